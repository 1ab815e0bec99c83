' Declares part of the main form: the imports, a panel, four groups of DataGridView columns, and
' private state for locating grid cells, holding text editing controls and a CSV display flag.
' Because the class is Partial, every field here is shared with all other declarations of frmMain.
' None is assigned here, so each starts as Nothing, 0 or False until other code sets it.
#Region "インポート"
Imports System.IO.Path
Imports System.Web
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports SecureStorage.frmMain
#End Region
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Private container field; like every field here, it stays Nothing until something assigns it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents so that methods of frmMain can attach to its events through Handles
    ''' clauses; the same holds for each column field below.
    ''' </summary>
    Friend WithEvents pnlShowCsv As System.Windows.Forms.Panel
    ''' <summary>
    ''' All five TS columns are plain text cells, unlike the UI and DI groups, which mix in button
    ''' and combo box columns.
    ''' </summary>
    Friend WithEvents TS_Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TS_Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TS_Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TS_Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TS_Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' A button column has no click event of its own; clicks on its cells are raised by the owning
    ''' grid, for example as CellContentClick.
    ''' </summary>
    Friend WithEvents UI_Column1 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents UI_Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UI_Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UI_Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UI_Column5 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents UI_Column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UI_Column7 As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' Combo box cells offer a drop-down list, and a value not found in the column's items makes
    ''' the grid raise DataError.
    ''' </summary>
    Friend WithEvents UI_Column8 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents UI_Column9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UI_Column10 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents UI_Column11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UI_Column12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UI_Column13 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UI_Column14 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UI_Column15 As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' The DI group puts buttons at positions 1 and 6 and a combo box at 4, whereas the UI group
    ''' has buttons at 1 and 5 and combo boxes at 8 and 10.
    ''' </summary>
    Friend WithEvents DI_Column1 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents DI_Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DI_Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DI_Column4 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents DI_Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DI_Column6 As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents DI_Column7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DI_Column8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DI_Column9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DI_Column10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DI_Column11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DI_Column12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DI_Column13 As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' All eight HI columns are text columns.
    ''' </summary>
    Friend WithEvents HI_Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HI_Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HI_Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HI_Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HI_Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HI_Column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HI_Column7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HI_Column8 As System.Windows.Forms.DataGridViewTextBoxColumn

#Region "フィールド"
    '--- DataGridView操作用 ---

    '列番号(ラインデータを扱う際に行の要素にアクセスするため)
    Private colNo As Integer
    '行番号
    Private rowNo As Integer
    '文字列編集用
    Private TextEditCtrl_UI As DataGridViewTextBoxEditingControl
    ''' <summary>
    ''' Because of its type, it can hold only the editing control of a text cell; combo box cells
    ''' use a different editing control type.
    ''' </summary>
    Private TextEditCtrl_DI As DataGridViewTextBoxEditingControl

    'CSV用
    Private blnShowCsv As Boolean

#End Region

End Class
