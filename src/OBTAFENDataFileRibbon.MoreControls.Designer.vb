Imports Microsoft.Office.Tools.Ribbon

Partial Class OBTAFENDataFileRibbon
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    Friend WithEvents btnGenHPI As RibbonButton
    Friend WithEvents Group1 As RibbonGroup
    Friend WithEvents btnShowHide As RibbonButton
    Friend WithEvents grpAbout As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents lbBOT As Microsoft.Office.Tools.Ribbon.RibbonLabel
    Friend WithEvents lbOBTAFEN As Microsoft.Office.Tools.Ribbon.RibbonLabel
    Friend WithEvents lbVersion As Microsoft.Office.Tools.Ribbon.RibbonLabel
End Class
