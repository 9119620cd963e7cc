' Gives each security group name a single shared spelling as a public string constant.
Namespace Constants
    Public Module SecurityGroup

        ''' <summary>
        ''' Const strings are copied into the code that uses them at compile time, so a changed
        ''' value reaches callers only after they are rebuilt; an ordinary = comparison in Visual
        ''' Basic is case-sensitive unless Option Compare Text is set.
        ''' </summary>
        Public Const ADMIN As String = "Admin"
        Public Const BILL_OF_MATERIALS As String = "Bill of Materials"
        Public Const CLIENTS As String = "Clients"
        Public Const JOB_CANCEL As String = "Job Cancel"
        Public Const JOB_COSTS As String = "Job Costs"
        Public Const JOB_INVOICED As String = "Job Invoiced"
        Public Const JOB_NEXT As String = "Job Next"
        Public Const JOBS As String = "Jobs"
        Public Const PRODUCT_PRICES As String = "Product Prices"
        Public Const PRODUCTION_LIST As String = "Production List"
        Public Const PRODUCTS As String = "Products"
        Public Const PURCHASING As String = "Purchasing"
        Public Const QUOTES As String = "Quotes"
        Public Const STOCK As String = "Stock"
        Public Const STOCK_ALLOCATION As String = "Stock Allocation"
        Public Const STOCK_VALUE As String = "Stock Value"
        Public Const STOCKTAKES As String = "Stocktakes"
        Public Const SUPPLIERS As String = "Suppliers"
        Public Const SYSTEM As String = "System"
        Public Const TEAM_ROLE As String = "Team Role"
        Public Const TIMESHEETS As String = "Timesheets"
        Public Const UNIVERSAL_FULL_ACCESS As String = "Universal Full Access"
        Public Const UNIVERSAL_READ_ONLY As String = "Universal Read Only"

    End Module
End Namespace
