'------------------------------------------------------------------------------
' Strongly typed access to My Project/Resources.resx: images (blank placeholders), the XML Signature and FatturaPA
' schemas and the invoice style sheets (Resources/).
'------------------------------------------------------------------------------
Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("PRINOFEN.Common.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property Save_as_icon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Save_as_icon", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property User_Group_icon() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("User_Group_icon", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property bonote_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("bonote_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property close_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("close_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property doublenext_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("doublenext_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property group_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("group_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ide_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ide_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property index_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("index_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property question_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("question_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property saveandclose_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("saveandclose_16x16", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property language_skills_icon_14() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("language_skills_icon_14", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NoteIcon() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("NoteIcon", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property xmldsig_core_schema() As Byte()
            Get
                Return CType(ResourceManager.GetObject("xmldsig_core_schema", resourceCulture), Byte())
            End Get
        End Property

        Friend ReadOnly Property Schema_del_file_xml_FatturaPA_v1_2_2() As Byte()
            Get
                Return CType(ResourceManager.GetObject("Schema_del_file_xml_FatturaPA_v1_2_2", resourceCulture), Byte())
            End Get
        End Property

        Friend ReadOnly Property Schema_del_file_xml_FatturaPA_versione_1_2_1() As Byte()
            Get
                Return CType(ResourceManager.GetObject("Schema_del_file_xml_FatturaPA_versione_1_2_1", resourceCulture), Byte())
            End Get
        End Property

        Friend ReadOnly Property Schema_del_file_xml_FatturaPA_versione_1_2_1a() As Byte()
            Get
                Return CType(ResourceManager.GetObject("Schema_del_file_xml_FatturaPA_versione_1_2_1a", resourceCulture), Byte())
            End Get
        End Property

        Friend ReadOnly Property FoglioStileAssoSoftware() As String
            Get
                Return ResourceManager.GetString("FoglioStileAssoSoftware", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Foglio_di_stile_fatturaPA_v1_2_3() As String
            Get
                Return ResourceManager.GetString("Foglio_di_stile_fatturaPA_v1_2_3", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Foglio_di_stile_fattura_ordinaria_ver1_2_3() As String
            Get
                Return ResourceManager.GetString("Foglio_di_stile_fattura_ordinaria_ver1_2_3", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
