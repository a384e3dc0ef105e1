Imports BaseLib205
Imports FbLib205
Imports CnstLib205

Partial Class frmBLx

End Class
