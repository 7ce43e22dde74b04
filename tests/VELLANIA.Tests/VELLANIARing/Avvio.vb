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
        _nuova = True
        Return app
    End Function

    ''' <summary>
    ''' The DB upgrade of the start, then the settings it reloads. A new company takes a copy of the one the first
    ''' upgrade of the run made for the same user (the upgrade takes seconds), unless copia is False.
    ''' </summary>
    Sub AggiornaDb(Optional riparazione As Boolean = False, Optional copia As Boolean = True)
        Dim chiave = SAPbobsCOM.StandIn.UserName & If(riparazione, "/riparazione", "")
        Dim file As String = Nothing
        If copia AndAlso _nuova AndAlso _copie.TryGetValue(chiave, file) Then
            Ripristina(file)
        Else
            Ring.DbUpgradeUI.UpgradeDb(riparazione)
            If _nuova Then
                file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".sqlite")
                Azienda.Esegui($"VACUUM INTO '{file}'")
                _copie(chiave) = file
                AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() IO.File.Delete(file)
            End If
        End If
        _nuova = False
        Ring.Servizi.Context.LoadRingParams()
    End Sub

    Private _nuova As Boolean
    Private ReadOnly _copie As New Dictionary(Of String, String)

    ''' <summary>Puts the tables, views, indexes and triggers of a copy in place of the company's own.</summary>
    Private Sub Ripristina(file As String)
        Dim oggetti = Function(schema As String, tipo As String)
                          Dim rs = DAL.B1Helper.ExecuteQuery($"SELECT name, sql FROM {schema}.sqlite_master WHERE type = '{tipo}' AND sql IS NOT NULL AND name NOT LIKE 'sqlite_%'")
                          Dim res As New List(Of String())
                          While Not rs.EoF
                              res.Add({CStr(rs.Fields.Item(0).Value), CStr(rs.Fields.Item(1).Value)})
                              rs.MoveNext()
                          End While
                          Return res
                      End Function
        For Each v In oggetti("main", "view")
            Azienda.Esegui($"DROP VIEW [{v(0)}]")
        Next
        For Each t In oggetti("main", "table")
            Azienda.Esegui($"DROP TABLE [{t(0)}]")
        Next
        Azienda.Esegui($"ATTACH '{file}' AS copia")
        For Each t In oggetti("copia", "table")
            Azienda.Esegui(t(1))
            Dim colonne = DAL.B1Helper.ExecuteQuery($"SELECT GROUP_CONCAT('[' || name || ']') FROM pragma_table_xinfo('{t(0)}', 'copia') WHERE hidden = 0").Fields.Item(0).Value
            Azienda.Esegui($"INSERT INTO main.[{t(0)}] ({colonne}) SELECT {colonne} FROM copia.[{t(0)}]")
        Next
        For Each tipo In {"index", "view", "trigger"}
            For Each o In oggetti("copia", tipo)
                Azienda.Esegui(o(1))
            Next
        Next
        Azienda.Esegui("DETACH copia")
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
