' Supplies the DevExpress grid with NTSGridView instances in place of the standard grid view,
' keeping the base GridInfoRegistrator behaviour for everything not overridden.
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Paint
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Registrator
Imports DevExpress.XtraGrid.Drawing
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Base.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Windows.Forms

Public Class NTSGridViewInfoRegistrator
	Inherits GridInfoRegistrator

	''' <summary>
	''' The grid argument goes unused, and every call builds a fresh view.
	''' </summary>
	Public Overrides Function CreateView(ByVal grid As DevExpress.XtraGrid.GridControl) As DevExpress.XtraGrid.Views.Base.BaseView
		Return New NTSGridView
	End Function

	Public Overrides ReadOnly Property ViewName() As String
		Get
			' This is the constant name that identifies this registrator's view kind.
			Return "NTSGridView"
		End Get
	End Property

End Class
