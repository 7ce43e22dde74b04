Imports System.Reflection
Imports VELLANIA.Common

''' <summary>
''' The add-on's start (004 mdlMain.StartAddOn) on a company the client stand-in has just opened, step by step as mdlMain
''' runs them: the steps that end the process (StopAddOn) are left out, so the tests call the start's own private steps.
''' </summary>
Friend Module Avvio

    ''' <summary>
    ''' A new company with the ERP's rows of scripts/azienda.sql, the client logged in to it as utente, the add-on connected
    ''' and its context loaded (mdlMain.CaricaContext).
    ''' </summary>
    Function NuovaAzienda(utente As String) As SAPbouiCOM.Application
        SAPbobsCOM.StandIn.UserName = utente
        Dim app = Azienda.Client()
        For Each riga In IO.File.ReadAllLines(IO.Path.Combine(Radice(), "scripts", "azienda.sql"))
            If riga.Trim() <> "" AndAlso Not riga.StartsWith("--") Then Azienda.Esegui(riga)
        Next
        Passo("CaricaContext")
        Return app
    End Function

    ''' <summary>The DB upgrade of the start (J03), then the settings it reloads.</summary>
    Sub AggiornaDb(Optional riparazione As Boolean = False)
        Ring.DbUpgradeUI.UpgradeDb(riparazione)
        Ring.Servizi.Context.LoadRingParams()
    End Sub

    ''' <summary>A private step of mdlMain (ControllaLicenza, ControllaLicenzaUtente, MessaggioDemo ...).</summary>
    Function Passo(nome As String, ParamArray argomenti As Object()) As Object
        Return GetType(Ring.mdlMain).GetMethod(nome, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, argomenti)
    End Function

    ''' <summary>Detaches a catcher from the client, which lives as long as the test process (its private RemoveHandlers).</summary>
    Sub Stacca(catcher As Object)
        catcher.GetType().GetMethod("RemoveHandlers", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(catcher, Nothing)
    End Sub

    Private Function Radice() As String
        Dim d = New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not IO.File.Exists(IO.Path.Combine(d.FullName, "VELLANIA.sln"))
            d = d.Parent
        End While
        Return d.FullName
    End Function

End Module
