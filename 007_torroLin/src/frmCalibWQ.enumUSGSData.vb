Partial Class frmCalibWQ
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Members take implicit Integer values in declared order: NWIS is 0 and WRDB is 3.
    ''' </summary>
    Friend Enum enumUSGSData As Integer
        NWIS
        Text
        WDM
        WRDB
    End Enum

End Class
