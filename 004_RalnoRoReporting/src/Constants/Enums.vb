Namespace Constants

    ''' <summary>Page size and orientation of a report.</summary>
    Public Enum PageTypes
        A4_Portrait = 0
        A4_Landscape = 1
    End Enum

    ''' <summary>
    ''' Kind of data in a grid column. The reports name the same kinds in several ways, so each
    ''' name is an alias of one of four kinds: text, number, yes/no and date.
    ''' </summary>
    Public Enum ColumnType
        Text = 0
        [String] = 0
        StringColumn = 0
        dbString = 0
        NonCurrencyText = 0
        Number = 1
        Numeric = 1
        [Decimal] = 1
        Decimal2 = 1
        DecimalColumn = 1
        dbNumeric = 1
        dbInt = 1
        NonCurrencyNumber = 1
        Bool = 2
        [Boolean] = 2
        BooleanColumn = 2
        [Date] = 3
    End Enum

    ''' <summary>What the total row shows under a column.</summary>
    Public Enum ColumnSummaryType
        None = 0
        Sum = 1
        ''' <summary>The column's summary text.</summary>
        Text = 2
    End Enum

    Public Enum AlignmentH
        Left = 0
        Center = 1
        Centre = 1
        Right = 2
    End Enum

    ''' <summary>What follows a section on the page.</summary>
    Public Enum SpacerType
        None = 0
        [Single] = 1
        Small = 2
        Space = 3
        Spacer = 4
        FixedAmount = 5
        Taller = 6
        LargeSpacer = 7
        TripleSpace = 8
        HorizontalLine = 9
        ItemBorder = 10
    End Enum

    ''' <summary>Which lines a grid or text section draws.</summary>
    Public Enum AbstractBorderType
        None = 0
        All = 1
        FullGrid = 2
        Black = 3
        ThinDarkBlue = 4
        FlatBorder = 5
        RowOver = 6
        PartialHorizontal = 7
        Bottom = 8
        TopBottomHeaderAll = 9
        Thick_Without_Row_Divider = 10
        NoInteriorVerticals = 11
        HeadingOnly = 12
    End Enum

End Namespace
