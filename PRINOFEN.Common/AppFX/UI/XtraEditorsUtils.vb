Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls

Namespace AppFX.UI
    ''' <summary>
    ''' Helpers for DevExpress editors. Combo fillers append items without clearing, so calling them
    ''' twice duplicates entries.
    ''' </summary>
    Public Class XtraEditorsUtils
        ''' <summary>
        ''' Popola l'image combo con un elenco di valori da una Enum con possibilità di esclusione di uno o più valori
        ''' </summary>
        ''' <typeparam name="TEnum">Tipo dell'Enum</typeparam>
        ''' <param name="imgCombo">ImageComboBox da popolare</param>
        ''' <param name="listaEsclusione">Lista dei valori che non verranno presi in considerazione</param>
        ''' <remarks></remarks>
        Public Shared Sub PopolaImageComboDaEnumConEsclusione(Of TEnum As Structure)(imgCombo As RepositoryItemImageComboBox, ParamArray listaEsclusione As TEnum())
            ' EndUpdate sits in Finally so the combo is released even if GetDisplayText or Add
            ' throws.
            imgCombo.BeginUpdate()
            Try
                Dim counter As Integer = 0
                ' GetValues returns values sorted by underlying value, with one entry per name, so
                ' aliased members appear more than once.
                Dim listaValori As Array = System.Enum.GetValues(GetType(TEnum))
                For Each valore As TEnum In listaValori
                    ' An empty ParamArray excludes nothing.
                    If Not listaEsclusione.Contains(valore) Then
                        ' Increment returns the new count n, and counter - 1 is then n - 1, so the
                        ' image index is the item's position in the combo. Example: A, B, C
                        ' excluding B gives A index 0 and C index 1.
                        imgCombo.Items.Add(New ImageComboBoxItem(EnumDisplayTextHelper.GetDisplayText(valore), valore, Math.Min(Threading.Interlocked.Increment(counter), counter - 1)))
                    End If
                Next
            Finally
                imgCombo.EndUpdate()
            End Try
        End Sub

        ''' <summary>
        ''' Popola l'image combo con un elenco di valori di una Enum
        ''' </summary>
        ''' <typeparam name="TEnum">Tipo dell'Enum</typeparam>
        ''' <param name="imgCombo">ImageComboBox da popolare</param>
        ''' <param name="listaValori">Lista dei valori da impostare nella combo</param>
        ''' <remarks></remarks>
        Public Shared Sub PopolaImageComboDaListaValoriEnum(Of TEnum As Structure)(imgCombo As RepositoryItemImageComboBox, ParamArray listaValori() As TEnum)
            imgCombo.BeginUpdate()
            Try
                Dim counter As Integer = 0
                For Each valore As TEnum In listaValori
                    ' Items keep the order passed. A repeated value is added twice, with its own
                    ' index.
                    imgCombo.Items.Add(New ImageComboBoxItem(EnumDisplayTextHelper.GetDisplayText(valore), valore, Math.Min(Threading.Interlocked.Increment(counter), counter - 1)))
                Next
            Finally
                imgCombo.EndUpdate()
            End Try
        End Sub

        ''' <summary>
        ''' Imposta una maschera di Edit specificata per un TextEdit
        ''' </summary>
        ''' <param name="edit">Componente nel quale impostare la maschera</param>
        ''' <param name="editMask">Maschera da impostare nel componente, come una numberMask (TXT, VALORE...)</param>
        ''' <remarks></remarks>
        Public Shared Sub SetNumericMaskToTextEdit(ByVal edit As TextEdit, ByVal editMask As String)
            ' editMask is read as a numeric format string because the mask type is Numeric.
            edit.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
            edit.Properties.Mask.EditMask = editMask
        End Sub

        ''' <summary>
        ''' Abilita o disabilita un pulsante inserito nella proprietà Buttons del ButtonEdit.
        ''' </summary>
        ''' <param name="btnEdit">EditButton nel quale andremo a ciclare i pulsanti</param>
        ''' <param name="tag">Tag da ricercare utilizzato come identificativo univoco</param>
        ''' <param name="enable">Abilitazione o disabilitazione del pulsante</param>
        ''' <remarks></remarks>
        Public Shared Sub EnableButtonEditButtonByTag(ByVal btnEdit As ButtonEdit, ByVal tag As String, ByVal enable As Boolean)
            ' Empty or whitespace-only tags are also rejected with ArgumentNullException, not only
            ' Nothing.
            If String.IsNullOrWhiteSpace(tag) Then
                Throw New ArgumentNullException("tag")
            End If

            Dim buttonFinded As Boolean = False
            For Each button As EditorButton In btnEdit.Properties.Buttons
                ' Only string tags are compared, ignoring case. The first match wins, and later
                ' buttons with the same tag are left unchanged.
                If TypeOf button.Tag Is String AndAlso String.Equals(button.Tag, tag, StringComparison.OrdinalIgnoreCase) Then
                    button.Enabled = enable
                    buttonFinded = True
                    Exit For
                End If
            Next

            If Not buttonFinded Then
                ' A tag with no matching button throws instead of being silently ignored.
                Throw New ApplicationException(String.Format("Bottone con tag '{0}' non trovato.", tag))
            End If
        End Sub
    End Class
End Namespace
