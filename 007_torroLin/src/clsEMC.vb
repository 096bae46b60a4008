''' <summary>
''' One line of EMC.txt: event mean concentrations and wash-off values of a model land use and
''' soil group.
''' </summary>
Public Class clsEMC
    Public ModelLULC As String
    Public HYDGRP As String
    Public TYPE As String
    Public BOD As String
    Public TN As String
    Public TP As String
    Public SQO As String
    Public ACQOP As String
    Public SQOLIM As String
    Public QSQOP As String

    Public Sub New(ByVal aModelLULC As String, ByVal aHYDGRP As String, ByVal aTYPE As String, ByVal aBOD As String, ByVal aTN As String,
                   ByVal aTP As String, ByVal aSQO As String, ByVal aACQOP As String, ByVal aSQOLIM As String, ByVal aQSQOP As String)
        ModelLULC = aModelLULC
        HYDGRP = aHYDGRP
        TYPE = aTYPE
        BOD = aBOD
        TN = aTN
        TP = aTP
        SQO = aSQO
        ACQOP = aACQOP
        SQOLIM = aSQOLIM
        QSQOP = aQSQOP
    End Sub
End Class
