Partial Class frmTskx

End Class
