Imports System.Configuration.Install
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
<RunInstaller(True)> _
Public Class UninstallX
    Inherits Installer

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub


    ''' <summary>
    ''' InitializeComponent is not called, so components stays Nothing and Dispose only reaches the
    ''' base.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Overloads Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        ' Call base method first
        MyBase.Uninstall(savedState)

        ' Now delete the application's data folders
        Try
            ' Runs only if the base uninstall returned; folder errors never fail the uninstall.
            DeleteFolders()
        Catch ex As Exception
            ' Ignore the Exception
        End Try
    End Sub

    Public Overloads Overrides Sub Rollback(ByVal savedState As System.Collections.IDictionary)
        ' Call base method first
        MyBase.Rollback(savedState)

        ' Now delete the application's data folders
        Try
            ' Same order as Uninstall: base rollback first, folder errors ignored.
            DeleteFolders()
        Catch ex As Exception
            ' Ignore the exception
        End Try
    End Sub

    Public Sub DeleteFolders()
        Dim uninstallFolder As String
        Dim xmlFolder As String
        Dim xmlFolderInfo As DirectoryInfo
        Dim infoFolderInfo As DirectoryInfo

        ' Paths come from this assembly's own location, so only the Xml and Info folders beside it
        ' are removed, each with all of its contents.
        Try
            ' Get full path of the current executing assembly
            uninstallFolder = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\"

            ' Create the full XML folder name.
            xmlFolder = uninstallFolder + "Xml"
            xmlFolderInfo = New DirectoryInfo(xmlFolder)
            infoFolderInfo = New DirectoryInfo(uninstallFolder + "Info")

            ' Check to see if the folder Exists.
            If xmlFolderInfo.Exists Then
                ' Ok, delete the folder
                xmlFolderInfo.Delete(True)
            End If
            ' Reached only if nothing above threw; an error on the Xml folder leaves Info in
            ' place.
            If infoFolderInfo.Exists Then
                ' Ok, delete the folder
                infoFolderInfo.Delete(True)
            End If

        Catch ex As Exception
            ' Ignore any exceptions - However you could log any error messages

        End Try
    End Sub
End Class
