' Declares the instance and shared state of a Windows Forms user control, plus its constructor and
' its disposal logic. Instance fields get their initial values as each control is created, just
' before the constructor body runs InitializeComponent.
Imports TORTERIO.Lib.Forms
Imports BricscadApp = Bricscad.ApplicationServices
Imports BricscadDb = Teigha.DatabaseServices
Imports BricscadGeom = Teigha.Geometry

Namespace TORTERIO.CBox
Partial Public Class UC_CBoxMain
    Inherits System.Windows.Forms.UserControl

    'Required by the Control Designer

    '---------------------------------------------------------------------------
    Private pUnsavedModificationsExist As Boolean = False
    Private pIsDebugMode As Boolean = False
    Private pPaletteSizeWithDetails As Integer = -1
    Private pPaletteSizeWithoutDetails As Integer = -1

    Private pCOMBListUpdating As Boolean = False
    ' dient dem Merken der zuletzt selektierten Node von pAcadScriptModules_TV_Main
    Private Shared pDragDestObjectsColor As System.Drawing.Color = Color.DarkBlue

    ''' <summary>
    ''' This is evaluated per instance at creation, so it starts at the current user's Documents
    ''' folder.
    ''' </summary>
    Private pXTPImportFolderPrev As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments

    Private pSearchStr As String = "*"
    Private pNodeColorMarked As Color = Color.LightSkyBlue
    Private tNodesFilteredStrU As String = ""
    Private pMaxRetries As Integer = 3
    '--------------------------------------------------

    Private Shared pSysVar_DYNMODE_DB As Teigha.DatabaseServices.Database = Nothing

    Private pToolTip As New System.Windows.Forms.ToolTip()
    '(Ist Node noch die selbe, wie letzter? Dann weiter anzeigen, ansonsten refreshen.) 
    Private pToolTipTimer As New System.Windows.Forms.Timer()
    Private pBlockNodeCheckedEvents As Boolean = False

    ''' <summary>
    ''' The field initializers above have already run here, so the code in InitializeComponent can
    ''' read them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' When disposing is False, the call comes from the finalizer, so the managed
            ' components are left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This sits in Finally so that base disposal still runs if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
