' Holds a settings form's control arrays, tab control and flags; MxRgst returns 0.
Imports System.Windows.Controls
Imports BaseLib205


Friend Class frmIni

    Dim SubHelpOnF As Boolean = False
    Dim CDLf As Short
    Dim CancelFlag As Boolean = False
    Public FirstCtrl As Control
    Public NoHelpFlag As Boolean = False

#Region "Wpf Code File"
    'ソリューションエクスプローラに、mdcprbar02.vb,frmxxx.Designer.vb,frmkk.xamlがある場合
    'それぞれ　ファイルの種類を　Visual Basic Compile , Visual Basic Compile , Page(マークアップ）
    'にする必要がある。　というか、ビルド時にはコンパイラに、デザイン時にはVSに理解できる形式が良い
    Friend ChkData() As System.Windows.Controls.CheckBox  'チェックボックスのコントロールアレイ
    Friend lblData() As Label
    Friend txtData() As TextBox
    Friend cboData() As ComboBox
    Friend cmdData() As Button

    Friend tabIni As TabControl
    ''' <summary>
    ''' Typed Object, so its elements are late-bound.
    ''' </summary>
    Friend tpgIni() As Object
#End Region

    Public Function MxRgst() As Short

        Return 0
    End Function


End Class
