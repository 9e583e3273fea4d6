Option Strict On
Option Explicit On

Imports System


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Public Module Localization
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("HelixPile.Localization", GetType(Localization).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Prepared from:.
        '''</summary>
        Public ReadOnly Property ABOUT_PREPARED() As String
            Get
                Return ResourceManager.GetString("ABOUT_PREPARED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to 111.
        '''</summary>
        Public ReadOnly Property ABOUT_VERSION() As String
            Get
                Return ResourceManager.GetString("ABOUT_VERSION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to a.
        '''</summary>
        Public ReadOnly Property BASE() As String
            Get
                Return ResourceManager.GetString("BASE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Chyba pri otvarani suboru!.
        '''</summary>
        Public ReadOnly Property BTN_OPEN_CRACH() As String
            Get
                Return ResourceManager.GetString("BTN_OPEN_CRACH", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to You are going to overwrite computation from date {0}! Do you want to continue?.
        '''</summary>
        Public ReadOnly Property BTN_SAVE_ASK() As String
            Get
                Return ResourceManager.GetString("BTN_SAVE_ASK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Chyba pri ukladani suboru!.
        '''</summary>
        Public ReadOnly Property BTN_SAVE_CRACH() As String
            Get
                Return ResourceManager.GetString("BTN_SAVE_CRACH", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Chyba pri ukladani suboru!.
        '''</summary>
        Public ReadOnly Property BTN_SAVE_CRACH_B() As String
            Get
                Return ResourceManager.GetString("BTN_SAVE_CRACH_B", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to B8.
        '''</summary>
        Public ReadOnly Property BUILD() As String
            Get
                Return ResourceManager.GetString("BUILD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;html xmlns v = &quot;urn:schemas-microsoft-com:vml&quot;
        '''xmlns:w = &quot;urn:schemas-microsoft-com:office:word&quot;
        '''xmlns = &quot;http://www.w3.org/TR/REC-html40&quot;&gt;
        '''     &lt;head&gt;
        '''&lt;link rel=File-List href=&quot;fileHtm_files/filelist.xml&quot;&gt;
        '''    &lt;/head&gt;
        '''   &lt;body style = &apos;tab-interval:.5in&apos; lang = EN-US style=&apos;text-justify-trim:punctuation&apos;&gt;
        '''     &lt;div class=Section1&gt;
        '''        &lt;p class=MsoNormal align=center style=&apos;margin-bottom:6.0pt;text-align:center&apos;&gt;
        '''            &lt;b&gt;
        '''               &lt;span style=&apos;font-size:18.0pt;line-height:115&apos;&gt;Study those FilesReport  Proj.Name &lt;o:p&gt;&lt;/o:p&gt;
        '''&lt;/span&gt;
        '''        &lt;/b&gt; &amp;lt;o:p&amp;gt;&amp;lt;/o:p&amp;gt;&lt;po [rest of string was truncated]&quot;;.
        '''</summary>
        Public ReadOnly Property FILES_HTM() As String
            Get
                Return ResourceManager.GetString("FILES_HTM", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;html xmlns v = &quot;urn:schemas-microsoft-com:vml&quot;
        '''xmlns:w = &quot;urn:schemas-microsoft-com:office:word&quot;
        '''xmlns = &quot;http://www.w3.org/TR/REC-html40&quot;&gt;
        '''     &lt;head&gt;
        '''&lt;link rel=File-List href=&quot;fileHtm_files/filelist.xml&quot;&gt;
        '''    &lt;/head&gt;
        '''   &lt;body style = &apos;tab-interval:.5in&apos; lang = EN-US style=&apos;text-justify-trim:punctuation&apos;&gt;
        '''     &lt;div class=Section1&gt;
        '''        &lt;p class=MsoNormal align=center style=&apos;margin-bottom:6.0pt;text-align:center&apos;&gt;
        '''            &lt;b&gt;
        '''               &lt;span style=&apos;font-size:18.0pt;line-height:115&apos;&gt;Study those Files  &amp;amp;Report &lt;o:p&gt;&lt;/o:p&gt;
        '''&lt;/span&gt;
        '''        &lt;/b&gt; &amp;lt;o:p&amp;gt;&amp;lt;/o:p&amp;gt;&lt; [rest of string was truncated]&quot;;.
        '''</summary>
        Public ReadOnly Property FILESREPORT_HTM() As String
            Get
                Return ResourceManager.GetString("FILESREPORT_HTM", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to General.
        '''</summary>
        Public ReadOnly Property FORMS_FRM_ABOUT() As String
            Get
                Return ResourceManager.GetString("FORMS_FRM_ABOUT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Input distribution of live load.
        '''</summary>
        Public ReadOnly Property FORMS_FRM_DIMENSIONS_DISTRIBUTION() As String
            Get
                Return ResourceManager.GetString("FORMS_FRM_DIMENSIONS_DISTRIBUTION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Alert.
        '''</summary>
        Public ReadOnly Property FORMS_FRM_MYMSGBOX() As String
            Get
                Return ResourceManager.GetString("FORMS_FRM_MYMSGBOX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Pile report.
        '''</summary>
        Public ReadOnly Property FORMS_FRM_PILE_REPORT() As String
            Get
                Return ResourceManager.GetString("FORMS_FRM_PILE_REPORT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Pile summary.
        '''</summary>
        Public ReadOnly Property FORMS_FRM_PILE_REPORT_ALL() As String
            Get
                Return ResourceManager.GetString("FORMS_FRM_PILE_REPORT_ALL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select the report language.
        '''</summary>
        Public ReadOnly Property FORMS_FRM_PILE_REPORT_LANGUAGE() As String
            Get
                Return ResourceManager.GetString("FORMS_FRM_PILE_REPORT_LANGUAGE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select the report language.
        '''</summary>
        Public ReadOnly Property FORMS_FRM_PILE_REPORT_OPTIONS() As String
            Get
                Return ResourceManager.GetString("FORMS_FRM_PILE_REPORT_OPTIONS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Pile results.
        '''</summary>
        Public ReadOnly Property FORMS_FRM_PILERESULTS() As String
            Get
                Return ResourceManager.GetString("FORMS_FRM_PILERESULTS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Pile data.
        '''</summary>
        Public ReadOnly Property FORMS_FRM_PILESTONE() As String
            Get
                Return ResourceManager.GetString("FORMS_FRM_PILESTONE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Language settings.
        '''</summary>
        Public ReadOnly Property FORMS_FRM_ROZSIRENIE() As String
            Get
                Return ResourceManager.GetString("FORMS_FRM_ROZSIRENIE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Otvaram....
        '''</summary>
        Public ReadOnly Property FORMS_FRM_SEC_LETHERDIM_TXT_OPEN_TITLE() As String
            Get
                Return ResourceManager.GetString("FORMS_FRM_SEC_LETHERDIM_TXT_OPEN_TITLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Vyberte subor.
        '''</summary>
        Public ReadOnly Property FORMS_FRM_SEC_SP_PREFAB_TXT_OPEN_TITLE() As String
            Get
                Return ResourceManager.GetString("FORMS_FRM_SEC_SP_PREFAB_TXT_OPEN_TITLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Main menu - setup.
        '''</summary>
        Public ReadOnly Property FORMS_FRM_SETUP() As String
            Get
                Return ResourceManager.GetString("FORMS_FRM_SETUP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to localizeTextBox.
        '''</summary>
        Public ReadOnly Property FORMS_FRM_SFINSTALL_INSTALLTXT() As String
            Get
                Return ResourceManager.GetString("FORMS_FRM_SFINSTALL_INSTALLTXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to rozbalit c.
        '''</summary>
        Public ReadOnly Property FORMS_ROLLDOWN_PRINT() As String
            Get
                Return ResourceManager.GetString("FORMS_ROLLDOWN_PRINT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Knihovna služeb mostních navrhování [B1].
        '''</summary>
        Public ReadOnly Property KSTATIC_B1_SECTIONLIST_1() As String
            Get
                Return ResourceManager.GetString("KSTATIC_B1_SECTIONLIST_1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Dopravný úrad.
        '''</summary>
        Public ReadOnly Property KSTATIC_B1_SECTIONLIST_1_DESC() As String
            Get
                Return ResourceManager.GetString("KSTATIC_B1_SECTIONLIST_1_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Knihovna služeb tunelových.
        '''</summary>
        Public ReadOnly Property KSTATIC_B1_SECTIONLIST_2() As String
            Get
                Return ResourceManager.GetString("KSTATIC_B1_SECTIONLIST_2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Dopravný úrad.
        '''</summary>
        Public ReadOnly Property KSTATIC_B1_SECTIONLIST_2_DESC() As String
            Get
                Return ResourceManager.GetString("KSTATIC_B1_SECTIONLIST_2_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Geoslužby.
        '''</summary>
        Public ReadOnly Property KSTATIC_B2_SECTIONLIST_1() As String
            Get
                Return ResourceManager.GetString("KSTATIC_B2_SECTIONLIST_1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Euro Index.
        '''</summary>
        Public ReadOnly Property KSTATIC_B3_EC_DIRECTORY_C() As String
            Get
                Return ResourceManager.GetString("KSTATIC_B3_EC_DIRECTORY_C", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Public ReadOnly Property KSTATIC_B4_SECTIONLIST_1() As String
            Get
                Return ResourceManager.GetString("KSTATIC_B4_SECTIONLIST_1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Kolektív.
        '''</summary>
        Public ReadOnly Property KSTATIC_B5_SECTIONLIST_1() As String
            Get
                Return ResourceManager.GetString("KSTATIC_B5_SECTIONLIST_1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Tunely .
        '''</summary>
        Public ReadOnly Property KSTATIC_B5_SECTIONLIST_1_DESC() As String
            Get
                Return ResourceManager.GetString("KSTATIC_B5_SECTIONLIST_1_DESC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Zoznam noriem.
        '''</summary>
        Public ReadOnly Property KSTATIC_C2_1_TXT_SLOVIENSKE_NORMY() As String
            Get
                Return ResourceManager.GetString("KSTATIC_C2_1_TXT_SLOVIENSKE_NORMY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to KSTATIC.
        '''</summary>
        Public ReadOnly Property KSTATIC_GENERAL_TXT_LISTOFNORMALIZATION() As String
            Get
                Return ResourceManager.GetString("KSTATIC_GENERAL_TXT_LISTOFNORMALIZATION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to ksbmlib.
        '''</summary>
        Public ReadOnly Property KSTATIC_GENERAL_TXT_LISTOFSTATION() As String
            Get
                Return ResourceManager.GetString("KSTATIC_GENERAL_TXT_LISTOFSTATION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to MEMO1.
        '''</summary>
        Public ReadOnly Property MEMO1() As String
            Get
                Return ResourceManager.GetString("MEMO1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to MEMO1.
        '''</summary>
        Public ReadOnly Property MEMO1INFO() As String
            Get
                Return ResourceManager.GetString("MEMO1INFO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to My BOX.
        '''</summary>
        Public ReadOnly Property MYBOX() As String
            Get
                Return ResourceManager.GetString("MYBOX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Ukončit aplikaci?.
        '''</summary>
        Public ReadOnly Property MYBOX_EXIT_INFO_C() As String
            Get
                Return ResourceManager.GetString("MYBOX_EXIT_INFO_C", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Opozorenie.
        '''</summary>
        Public ReadOnly Property MYBOX_EXIT_TITLE_C() As String
            Get
                Return ResourceManager.GetString("MYBOX_EXIT_TITLE_C", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Vymazat.
        '''</summary>
        Public ReadOnly Property MYBOX_KILL_TXT() As String
            Get
                Return ResourceManager.GetString("MYBOX_KILL_TXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SetAt.
        '''</summary>
        Public ReadOnly Property MYBOX_SETAT_TXT() As String
            Get
                Return ResourceManager.GetString("MYBOX_SETAT_TXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SetHeigth.
        '''</summary>
        Public ReadOnly Property MYBOX_SETHEIGTH_TXT() As String
            Get
                Return ResourceManager.GetString("MYBOX_SETHEIGTH_TXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SetText.
        '''</summary>
        Public ReadOnly Property MYBOX_SETTEXT_TXT() As String
            Get
                Return ResourceManager.GetString("MYBOX_SETTEXT_TXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SetWIdth.
        '''</summary>
        Public ReadOnly Property MYBOX_SETWIDTH_TXT() As String
            Get
                Return ResourceManager.GetString("MYBOX_SETWIDTH_TXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SetWnet.
        '''</summary>
        Public ReadOnly Property MYBOX_SETWNET_TXT() As String
            Get
                Return ResourceManager.GetString("MYBOX_SETWNET_TXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to SetXY.
        '''</summary>
        Public ReadOnly Property MYBOX_SETXY_TXT() As String
            Get
                Return ResourceManager.GetString("MYBOX_SETXY_TXT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to GeoChang™ Studio.
        '''</summary>
        Public ReadOnly Property PROG_NAME() As String
            Get
                Return ResourceManager.GetString("PROG_NAME", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to GeoChang™ Studio.
        '''</summary>
        Public ReadOnly Property PROGRAME_TITLE() As String
            Get
                Return ResourceManager.GetString("PROGRAME_TITLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;p align=&quot;center&quot;&gt; &lt;strong&gt;DESIGN OF PILE FOUNDATION&lt;/strong&gt;&lt;br&gt; &lt;strong&gt; Helix 2012&lt;/strong&gt;&lt;/p&gt; 
        '''&lt;p&gt; The program should design length and diameter of pile foundation for single pile or pile groups. &lt;/p&gt; 
        '''&lt;p&gt; The systems supports the following soil layers:&lt;/p&gt; 
        '''&lt;ol&gt; 
        '''	3&lt;li&gt;Gravels and clayey gravels, sands and clayey sands. In this soil type, the program compute ultimate load capacity of [rest of string was truncated]&quot;;.
        '''</summary>
        Public ReadOnly Property PSTATIC_1() As String
            Get
                Return ResourceManager.GetString("PSTATIC_1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;p&gt;in preparation&lt;/p&gt;.
        '''</summary>
        Public ReadOnly Property PSTATIC_2() As String
            Get
                Return ResourceManager.GetString("PSTATIC_2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;p&gt;in preparation&lt;/p&gt;.
        '''</summary>
        Public ReadOnly Property PSTATIC_3() As String
            Get
                Return ResourceManager.GetString("PSTATIC_3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to &lt;p&gt;in preparation&lt;/p&gt;.
        '''</summary>
        Public ReadOnly Property PSTATIC_4() As String
            Get
                Return ResourceManager.GetString("PSTATIC_4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Not inicialized.
        '''</summary>
        Public ReadOnly Property THEPROGRAMNOTINICIALIZED() As String
            Get
                Return ResourceManager.GetString("THEPROGRAMNOTINICIALIZED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Uzil.
        '''</summary>
        Public ReadOnly Property UZIL() As String
            Get
                Return ResourceManager.GetString("UZIL", resourceCulture)
            End Get
        End Property
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public ReadOnly Property ic_fatcow_opated_page_red() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ic_fatcow_opated_page_red", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public ReadOnly Property print() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("print", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public ReadOnly Property sf_system() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("sf_system", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public ReadOnly Property word() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("word", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
