Namespace Controls.Grids
    ''' <summary>
    ''' How a grid column shows its cells. The screens use several names for each kind.
    ''' </summary>
    Public Enum ColumnType
        ''' <summary>
        ''' The ten base kinds take the values 0 to 9, and every member after Separator is an alias
        ''' equal to one of them. A comparison or a Select Case therefore cannot tell an alias from
        ''' its base kind: Hidden compares equal to Text.
        ''' </summary>
        Text = 0
        Numeric = 1
        [Integer] = 2
        [Boolean] = 3
        ComboBox = 4
        Button = 5
        ''' <summary>
        ''' Button, DeleteButton and DropDownButton are separate values, but the grid builds all
        ''' three as button columns. Only DropDownButton opens a menu, and only DeleteButton is
        ''' hidden, like a data-action button, while the grid is not editable.
        ''' </summary>
        DeleteButton = 6
        DropDownButton = 7
        [Date] = 8
        Separator = 9
        ' Text
        [String] = Text
        [Object] = Text
        TextBox = Text
        TextBoxColumn = Text
        RadTextBoxColumn = Text
        GridText = Text
        Standard = Text
        Original = Text
        Unlinked = Text
        Unbound_String = Text
        SpreadField = Text
        KeyField = Text
        IDColumn = Text
        DistributedKeyColumn = Text
        ''' <summary>
        ''' Hidden and RowHeader equal Text, so they build the same text column as Text. This value
        ''' gives them no hiding or row-header role of its own.
        ''' </summary>
        Hidden = Text
        RowHeader = Text
        ' Numbers
        Number = Numeric
        [Decimal] = Numeric
        DecimalColumn = Numeric
        NumericTextBox = Numeric
        SpreadNumericField = Numeric
        GridNumericUpDown = Numeric
        Int = [Integer]
        IntegerColumn = [Integer]
        IntegerField = [Integer]
        ' Tick boxes
        CheckBox = [Boolean]
        CheckBoxColumn = [Boolean]
        RadCheckBoxColumn = [Boolean]
        GridCheckBox = [Boolean]
        Check = [Boolean]
        BooleanField = [Boolean]
        ImageCheckBox = [Boolean]
        ' Lists
        Combo = ComboBox
        Dropdown = ComboBox
        List = ComboBox
        ' Buttons
        ButtonColumn = Button
        GridButton = Button
        RadButtonColumn = Button
        ButtonField = Button
        ' Separators
        SeparatorField = Separator
        GridSeparator = Separator
    End Enum

    ''' <summary>
    ''' With Sum, the grid totals the column over its rows that are not deleted and shows the total
    ''' in the summary line under the grid. None adds nothing to that line.
    ''' </summary>
    Public Enum ColumnSummaryType
        None = 0
        Sum = 1
    End Enum
End Namespace
