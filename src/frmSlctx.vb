'ダイアログ関数　2011~8~30

Imports System.Object
Imports Microsoft.Win32
Imports BaseLib205
Imports CnstLib205

Partial Class frmSlctx
    ''' <summary>
    ''' WithEvents lets handlers in this partial class bind to these fields through Handles clauses.
    ''' </summary>
    Dim WithEvents ChkData As Button
    Dim WithEvents lblData As Label
    Dim WithEvents txtData As TextBox
    Dim WithEvents cboData As ComboBox
    Dim WithEvents cmdData As Button


End Class
