''' <summary>
''' Creates one instance each of three forms, shared program-wide.
''' </summary>
Module Module1
    Public frmusr As New frmUsrx
    Public frmTBL As New frmTBLx
    Public frmPr As New frmPrx     ' データセット用画像及びデータを修正するプリントルーチン

End Module
