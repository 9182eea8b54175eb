Partial Public Class OBTAFENDataFileRibbon

End Class
