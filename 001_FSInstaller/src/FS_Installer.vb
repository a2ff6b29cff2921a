' Declares the installer form's state: the WithEvents controls it reacts to, its constants, and
' fields for airport details, chosen folders, selected options and flags for what is already
' installed. The constructor runs InitializeComponent so every control exists before anything else
' touches it. Dispose frees the components container before the base form disposes itself. Option
' Strict Off allows late binding and implicit narrowing conversions anywhere in this class.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Reflection
Imports System.ComponentModel
Imports System.Drawing.Printing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FS_Installer
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' The Try/Finally makes the base form's Dispose run even if releasing the components
        ' container throws, so the form's own resources are still released.
        Try
            ' The container is disposed only on an explicit Dispose call (Disposing True) and only
            ' when it was created, so a finalizer pass never touches other managed objects.
            If Disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(Disposing)
        End Try
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Declared WithEvents so any Handles clauses on these controls attach when the field is
    ''' assigned and detach when it is reassigned or set to Nothing.
    ''' </summary>
    Friend WithEvents chkCustomAI_1 As System.Windows.Forms.CheckBox
    Friend WithEvents lblAI As System.Windows.Forms.Label
    Friend WithEvents btnPath_VIVA As System.Windows.Forms.Button
    Friend WithEvents tbPath_VIVA As System.Windows.Forms.TextBox
    Friend WithEvents btnPath_AC As System.Windows.Forms.Button
    Friend WithEvents tbPath_AC As System.Windows.Forms.TextBox
    Friend WithEvents gbVIVA_Version As System.Windows.Forms.GroupBox
    Friend WithEvents rbViva_Org As System.Windows.Forms.RadioButton
    Friend WithEvents rbViva_PS As System.Windows.Forms.RadioButton
    Friend WithEvents rbUpdate_VicPlus As System.Windows.Forms.RadioButton
    Friend WithEvents chkAutoJetways As System.Windows.Forms.CheckBox
    Friend WithEvents lblLights As System.Windows.Forms.Label
    Friend WithEvents chkStaticAC_3 As System.Windows.Forms.CheckBox
    Friend WithEvents gbLights As System.Windows.Forms.GroupBox
    Friend WithEvents rbLights_Custom As System.Windows.Forms.RadioButton
    Friend WithEvents rbLights_Stock As System.Windows.Forms.RadioButton
    Friend WithEvents chkAutoGates As System.Windows.Forms.CheckBox
    Friend WithEvents chkOptionalScenery_4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkStaticAC_4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkOptionalScenery_2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkOptionalScenery_3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkStaticAC_2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkOptionalScenery_1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkStaticAC_1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkOptionalScenery_6 As System.Windows.Forms.CheckBox
    Friend WithEvents chkOptionalScenery_5 As System.Windows.Forms.CheckBox
    Friend WithEvents chkStaticAC_5 As System.Windows.Forms.CheckBox
    Friend WithEvents chkSaveAll As System.Windows.Forms.CheckBox
    Friend WithEvents chkStaticAC_6 As System.Windows.Forms.CheckBox
    Friend WithEvents chkCustomAI_6 As System.Windows.Forms.CheckBox
    Friend WithEvents chkCustomAI_5 As System.Windows.Forms.CheckBox
    Friend WithEvents chkCustomAI_4 As System.Windows.Forms.CheckBox
#End Region

    Private Const INSTALLER_VERSION As String = "1.13"

    Private Const SPACING_RB As Integer = 25
    Private Const SPACING_CHK As Integer = 30

    ''' <summary>
    ''' This constant and the one below are fixed text, so every use of them gets the same folder
    ''' name and subpath.
    ''' </summary>
    Private Const TOPFOLDER_VICPLUS As String = "VicPlus Higher Priority"
    ''' <summary>
    ''' A relative path with no leading backslash, so Path.Combine treats it as relative and appends
    ''' it under whatever root it is combined with.
    ''' </summary>
    Private Const SUBPATH_VICPLUS As String = "FSAddon\VictoriaPlus"

    ''' <summary>
    ''' Friend rather than Private, so other code in the same assembly can read and set these
    ''' values. They start as empty strings rather than Nothing, so comparisons and concatenation
    ''' work before they are set.
    ''' </summary>
    Friend AIRPORT As String = ""
    Friend VERSION As String = ""
    Friend RELEASE As String = ""

    Friend SERVER As String = ""
    Friend REPORT_TO As String = ""

    Private AIRCRAFT As Boolean = False
    Private CUSTOM_LIGHTS As Boolean = False
    Private HTAI_CESSNAS As String = ""

    ''' <summary>
    ''' Six numbered slots for static aircraft, followed by six for optional scenery and six for
    ''' custom AI. Each slot starts as an empty string.
    ''' </summary>
    Private STATIC_AC_1 As String = ""
    Private STATIC_AC_2 As String = ""
    Private STATIC_AC_3 As String = ""
    Private STATIC_AC_4 As String = ""
    Private STATIC_AC_5 As String = ""
    Private STATIC_AC_6 As String = ""

    Private SCENERY_1 As String = ""
    Private SCENERY_2 As String = ""
    Private SCENERY_3 As String = ""
    Private SCENERY_4 As String = ""
    Private SCENERY_5 As String = ""
    Private SCENERY_6 As String = ""

    Private CUSTOM_AI_1 As String = ""
    Private CUSTOM_AI_2 As String = ""
    Private CUSTOM_AI_3 As String = ""
    Private CUSTOM_AI_4 As String = ""
    Private CUSTOM_AI_5 As String = ""
    Private CUSTOM_AI_6 As String = ""


    Private KEYFILE As String = ""
    Private TOPFOLDER As String = ""

    Private ADDON_NAME As String = ""

    ''' <summary>
    ''' A mutable field rather than a constant, so its starting value of 18 can be changed at run
    ''' time.
    ''' </summary>
    Private PB_COUNT_BASE As Integer = 18
    ' Variables to determine whether installed
    ' from other audition modules
    Private bCYYJ As Boolean = False
    ''' <summary>
    ''' These flags and the "installed" flags below all start False, so each one reads as not found
    ''' until code sets it.
    ''' </summary>
    Private bVanPlus As Boolean = False
    Private bVicPlus As Boolean = False
    Private bBCRoads As Boolean = False
    Private bEVI As Boolean = False

    ' Variable to determine if another module has already been installed
    Private bInstalled_UT_FS9 As Boolean = False
    Private bInstalled_UT_FSX As Boolean = False
    Private bInstalled_ORBX_PNW As Boolean = False
    Private bInstalled_VanPlus As Boolean = False
    Private bInstalled_VicPlus_FS9 As Boolean = False
    Private bInstalled_VicPlus_FSX_V7 As Boolean = False
    Private bInstalled_VicPlus_FSX_V8 As Boolean = False
    Private bInstalled_EVI As Boolean = False
    Private bInstalled_BCRoads As Boolean = False
    Private bVicPlus_Warning_Issued As Boolean = False

    Private sVer As String = ""

    Private bNew_FS9 As Boolean = False
    Private bNew_FSX As Boolean = False

    Private bUpdate_FS9 As Boolean = False
    Private bUpdate_FSX As Boolean = False
    Private bUpdate_VicPlus As Boolean = False

    Private sPath_FS9 As String = ""
    Private sPath_FSX As String = ""
    Private sPath_VicPlus As String = ""

    Private sPath_AC_FS9 As String = ""
    Private sPath_AC_FSX As String = ""

    Private sPath_VIVA_FS9 As String = ""
    Private sPath_VIVA_FSX As String = ""

    Private sPath_Install_FS9 As String = ""
    Private sPath_Install_FSX As String = ""

    Private sPath_Installed_VicPlus_V7 As String = ""

    ''' <summary>
    ''' Unlike most flags here, this one starts True.
    ''' </summary>
    Private bStartup As Boolean = True
    Private bACInstalledMsgIssued As Boolean = False
    Private bOKToOverwriteAC As Boolean = False

    Private sHTAICessnas_Warning_Issued As String = ""

    ''' <summary>
    ''' Created with the form instance, not in InitializeComponent, so it is never added to the
    ''' components container that Dispose releases.
    ''' </summary>
    Private tmrStartUp As New Timer

    ''' <summary>
    ''' These fields have no initializer, so they start as Nothing rather than the empty strings
    ''' used above. Code that concatenates or compares them before assignment sees Nothing.
    ''' </summary>
    Private sPath_FS As String
    Private sFolder_Unique As String
    Private sFolder_Install As String
    Private sFolder_Main As String
    Private sFolder_bak As String
    Private sTopFolder As String
    Private sFolder_Main_Scenery As String                 ' Main scenery of core airport. Installed into main/scenery
    Private sFolder_Archive As String                      ' Archive folder - all contents of install (zip) file 
    Private sFolder_Main_Texture As String                 ' Main textures of core airport
    Private sFolder_Landclass As String                    ' Landclass files of core airport
    Private sFolder_Compatibility As String                ' Compatibility scan - primarily for OpenSceneryX
    Private sFolder_OptionalScenery As String              ' Additional sceneries, eg BC Ferries, BC Roads
    Private sFolder_AC As String                           ' Whether AC are to be installed
    Private sFolder_FS As String                           ' FS root
    Private sFolder_SWS As String

    ''' <summary>
    ''' Starts at 0 until assigned, because it has no initializer.
    ''' </summary>
    Private pbMax As Integer

    ''' <summary>
    ''' Starts True, while the message flag below starts False.
    ''' </summary>
    Private bFirst As Boolean = True
    Private bMsgIssued_SL As Boolean = False

End Class
