Imports System.Data.OleDb

Partial Class CondensedTest
#Region " Detailed Item Analysis Data Table "

    Partial Public Class DetailItemAnalysisDataTable
        Inherits Global.System.Data.DataTable

        Private columnTotalValid As Global.System.Data.DataColumn

        Private columnTotalPer As Global.System.Data.DataColumn

        Private columnTotalInvalid As Global.System.Data.DataColumn

#Region " Properties "
        Public ReadOnly Property TotalValidColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTotalValid
            End Get
        End Property

        Public ReadOnly Property TotalPerColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTotalPer
            End Get
        End Property

        Public ReadOnly Property TotalInvalidColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTotalInvalid
            End Get
        End Property
#End Region

    End Class ' DetailItemAnalysisDataTable 

#End Region

#Region " Condensed Student Report Data Table "

    Partial Public Class CondensedStudentReportDataTable
        Inherits Global.System.Data.DataTable

        Private columnRespondent As Global.System.Data.DataColumn

        Public ReadOnly Property RespondentColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRespondent
            End Get
        End Property

    End Class ' CondensedStudentReportDataTable 

#End Region


End Class
