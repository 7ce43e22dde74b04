' Brings the add-on's schema from the version stored in the database up to the version the add-on
' declares, one numbered step at a time. Upgrade reads the stored version. For each following
' number it raises UpgradingToVersion and then calls UpgradeToVersion. UpgradeToVersion runs the
' matching step class inside a company transaction, stores the new version number and logs it. In
' repair mode a step runs without a transaction, and the "already exists" errors in Common.DbUtil
' are off, so objects that already exist do not stop the step. Those flags are shared static state
' and are turned back on after every step.
Imports VELLANIA.Common.DAL

Friend Class DbUpgrader
    ''' <summary>
    ''' Raised just before a step runs, carrying the version about to be applied. DbUpgradeUI uses
    ''' it to update its progress message.
    ''' </summary>
    Public Shared Event UpgradingToVersion(ByVal version As Integer, ByVal repairMode As Boolean)

    Public Shared Sub Upgrade(ByVal repairMode As Boolean)
        ' Example: stored 1070 and declared 1073 run steps 1071, 1072 and 1073 in that order. If
        ' the stored version is equal to or above the declared one, the loop never runs. An
        ' exception in a step ends the loop, so the stored version stays at the last step that
        ' completed.
        Dim currVersion As Integer = AddonsDM.GetCurrDbVersion(AddonInfo.Name)
        Dim nextVersion As Integer = currVersion + 1
        Dim lastVersion As Integer = AddonInfo.DbVersion

        For i As Integer = nextVersion To lastVersion
            RaiseEvent UpgradingToVersion(i, repairMode)

            UpgradeToVersion(i, repairMode)
        Next
    End Sub

    Private Shared Sub UpgradeToVersion(ByVal version As Integer, ByVal repairMode As Boolean)
        Dim useTransaction As Boolean = True

        ' Without a transaction, each change in a repair step takes effect on its own. A failure
        ' partway through leaves the earlier changes of that step in place.
        If repairMode Then
            TurnExceptionsOff()
            useTransaction = False
        End If

        Try
            If useTransaction Then
                mdlMain.Company.StartTransaction()
            End If

            ' Each new schema version needs its own case here. A number with no case changes
            ' nothing, yet the lines after the Select still record it as applied.
            Select Case version
                Case 1000
                    DbUpgradeToVs1000.Upgrade()
                Case 1001
                    DbUpgradeToVs1001.Upgrade()
                Case 1002
                    DbUpgradeToVs1002.Upgrade()
                Case 1003
                    DbUpgradeToVs1003.Upgrade()
                Case 1004
                    DbUpgradeToVs1004.Upgrade()
                Case 1005
                    DbUpgradeToVs1005.Upgrade()
                Case 1006
                    DbUpgradeToVs1006.Upgrade()
                Case 1007
                    DbUpgradeToVs1007.Upgrade()
                Case 1008
                    DbUpgradeToVs1008.Upgrade()
                Case 1009
                    DbUpgradeToVs1009.Upgrade()
                Case 1010
                    DbUpgradeToVs1010.Upgrade()
                Case 1011
                    DbUpgradeToVs1011.Upgrade()
                Case 1012
                    DbUpgradeToVs1012.Upgrade()
                Case 1013
                    DbUpgradeToVs1013.Upgrade()
                Case 1014
                    DbUpgradeToVs1014.Upgrade()
                Case 1015
                    DbUpgradeToVs1015.Upgrade()
                Case 1016
                    DbUpgradeToVs1016.Upgrade()
                Case 1017
                    DbUpgradeToVs1017.Upgrade()
                Case 1018
                    DbUpgradeToVs1018.Upgrade()
                Case 1019
                    DbUpgradeToVs1019.Upgrade()
                Case 1020
                    DbUpgradeToVs1020.Upgrade()
                Case 1021
                    DbUpgradeToVs1021.Upgrade()
                Case 1022
                    DbUpgradeToVs1022.Upgrade()
                Case 1023
                    DbUpgradeToVs1023.Upgrade()
                Case 1024
                    DbUpgradeToVs1024.Upgrade()
                Case 1025
                    DbUpgradeToVs1025.Upgrade()
                Case 1026
                    DbUpgradeToVs1026.Upgrade()
                Case 1027
                    DbUpgradeToVs1027.Upgrade()
                Case 1028
                    DbUpgradeToVs1028.Upgrade()
                Case 1029
                    DbUpgradeToVs1029.Upgrade()
                Case 1030
                    DbUpgradeToVs1030.Upgrade()
                Case 1031
                    DbUpgradeToVs1031.Upgrade()
                Case 1032
                    DbUpgradeToVs1032.Upgrade()
                Case 1034
                    DbUpgradeToVs1034.Upgrade()
                Case 1035
                    DbUpgradeToVs1035.Upgrade()
                Case 1036
                    DbUpgradeToVs1036.Upgrade()
                Case 1037
                    DbUpgradeToVs1037.Upgrade()
                Case 1038
                    DbUpgradeToVs1038.Upgrade()
                Case 1039
                    DbUpgradeToVs1039.Upgrade()
                Case 1040
                    DbUpgradeToVs1040.Upgrade()
                Case 1041
                    DbUpgradeToVs1041.Upgrade()
                Case 1042
                    DbUpgradeToVs1042.Upgrade()
                Case 1043
                    DbUpgradeToVs1043.Upgrade()
                Case 1044
                    DbUpgradeToVs1044.Upgrade()
                Case 1045
                    DbUpgradeToVs1045.Upgrade()
                Case 1046
                    DbUpgradeToVs1046.Upgrade()
                Case 1047
                    DbUpgradeToVs1047.Upgrade()
                Case 1048
                    DbUpgradeToVs1048.Upgrade()
                Case 1049
                    DbUpgradeToVs1049.Upgrade()
                Case 1050
                    DbUpgradeToVs1050.Upgrade()
                Case 1051
                    DbUpgradeToVs1051.Upgrade()
                Case 1052
                    DbUpgradeToVs1052.Upgrade()
                Case 1053
                    DbUpgradeToVs1053.Upgrade()
                Case 1054
                    DbUpgradeToVs1054.Upgrade()
                Case 1055
                    DbUpgradeToVs1055.Upgrade()
                Case 1056
                    DbUpgradeToVs1056.Upgrade()
                Case 1057
                    DbUpgradeToVs1057.Upgrade()
                Case 1058
                    DbUpgradeToVs1058.Upgrade()
                Case 1059
                    DbUpgradeToVs1059.Upgrade()
                Case 1060
                    DbUpgradeToVs1060.Upgrade()
                Case 1061
                    DbUpgradeToVs1061.Upgrade()
                Case 1062
                    DbUpgradeToVs1062.Upgrade()
                Case 1063
                    DbUpgradeToVs1063.Upgrade()
                Case 1064
                    DbUpgradeToVs1064.Upgrade()
                Case 1065
                    DbUpgradeToVs1065.Upgrade()
                Case 1066
                    DbUpgradeToVs1066.Upgrade()
                Case 1067
                    DbUpgradeToVs1067.Upgrade()
                Case 1068
                    DbUpgradeToVs1068.Upgrade()
                Case 1069
                    DbUpgradeToVs1069.Upgrade()
                Case 1070
                    DbUpgradeToVs1070.Upgrade()
                Case 1071
                    DbUpgradeToVs1071.Upgrade()
                Case 1072
                    DbUpgradeToVs1072.Upgrade()
                Case 1073
                    DbUpgradeToVs1073.Upgrade()
            End Select

            ' The version is written and logged before the commit. If either call throws, the
            ' catch rolls back the step's schema changes along with it.
            AddonsDM.UpdateVersion(AddonInfo.Name, version)
            ScriviLogUpgrade(version)

            ' This checks whether a transaction is actually open, not the useTransaction flag, so
            ' repair mode never tries to commit.
            If mdlMain.Company.InTransaction Then
                mdlMain.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit)
            End If
        Catch ex As Exception
            ' Errors from the rollback are ignored, so the exception that gets rethrown is the one
            ' that failed the step.
            Try
                If mdlMain.Company.InTransaction Then
                    mdlMain.Company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack)
                End If
            Catch innerEx As Exception

            End Try
            Throw
        Finally
            ' Runs after every step, whether it succeeds or fails and in both modes. This restores
            ' the raising behaviour that later DbUtil callers rely on.
            TurnExceptionsOn()
        End Try
    End Sub

    ''' <summary>
    ''' Failures while writing the log entry are ignored. The entry is written before the commit, so
    ''' a logging error cannot roll back a finished step.
    ''' </summary>
    Private Shared Sub ScriviLogUpgrade(ByVal version As Integer)
        Try
            Common.Servizi.ServiziLog.LogException(New Common.BO.Eccezione With {.Messaggio = "DbUpgraded to version: " & version})
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Covers five kinds of object: tables, fields, keys, queries and UDOs. Steps that run here
    ''' with the flags off do not stop when an object already exists.
    ''' </summary>
    Private Shared Sub TurnExceptionsOff()
        Common.DbUtil.ThrowTableAlreadyExistsException = False
        Common.DbUtil.ThrowFieldAlreadyExistsException = False
        Common.DbUtil.ThrowKeyAlreadyExistsException = False
        Common.DbUtil.ThrowQueryAlreadyExistsException = False
        Common.DbUtil.ThrowUDOAlreadyExistsException = False
    End Sub

    Private Shared Sub TurnExceptionsOn()
        Common.DbUtil.ThrowTableAlreadyExistsException = True
        Common.DbUtil.ThrowFieldAlreadyExistsException = True
        Common.DbUtil.ThrowKeyAlreadyExistsException = True
        Common.DbUtil.ThrowQueryAlreadyExistsException = True
        Common.DbUtil.ThrowUDOAlreadyExistsException = True
    End Sub
End Class
