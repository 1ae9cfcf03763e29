' Carries the parts of an object query as one unit: four SQL WHERE fragments, a top-N row count
' and the name of a process-state column. Values are set once through the constructor and are only
' read back through read-only properties, so an instance cannot change after it is built.
Imports System.Xml.Serialization


Public Class ObjectsFilter_cls


    Private WhereIrOrDsDataSql_lp As String
    Private WhereIrObjectNameSql_lp As String
    Private WhereObjectDataSql_lp As String
    Private WhereProcessDataSql_lp As String
    Private SelectTop_lp As Integer
    Private ProcessProcStateCol_lp As String

    ''' <summary>
    ''' Values are stored exactly as passed, with no checks; Nothing, empty text or a zero or
    ''' negative count pass through unchanged to whoever reads the properties.
    ''' </summary>
    Sub New(whereIrOrDsDataSql As String, whereIrObjectNameSql As String, whereObjectDataSql As String, whereProcessDataSql As String, selectTopN As Integer, processProcStateCol As String)
        WhereIrOrDsDataSql_lp = whereIrOrDsDataSql
        WhereIrObjectNameSql_lp = whereIrObjectNameSql
        WhereObjectDataSql_lp = whereObjectDataSql
        WhereProcessDataSql_lp = whereProcessDataSql
        SelectTop_lp = selectTopN
        ProcessProcStateCol_lp = processProcStateCol
    End Sub

    Public ReadOnly Property WhereIrOrDsDataSql As String
        Get
            Return WhereIrOrDsDataSql_lp
        End Get
    End Property
    Public ReadOnly Property WhereIrObjectNameSql As String
        Get
            Return WhereIrObjectNameSql_lp
        End Get
    End Property
    Public ReadOnly Property WhereObjectDataSql As String
        Get
            Return WhereObjectDataSql_lp
        End Get
    End Property
    Public ReadOnly Property WhereProcessDataSql As String
        Get
            Return WhereProcessDataSql_lp
        End Get
    End Property
    ''' <summary>
    ''' The count is handed back as given; any meaning of zero or negative values is left to the
    ''' code that builds the query.
    ''' </summary>
    Public ReadOnly Property SelectTop As Integer
        Get
            Return SelectTop_lp
        End Get
    End Property
    Public ReadOnly Property ProcessProcStateCol As String
        Get
            Return ProcessProcStateCol_lp
        End Get
    End Property

End Class
