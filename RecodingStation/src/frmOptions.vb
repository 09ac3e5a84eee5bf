' Designer half of the options form, holding its component disposal and the state fields that the
' form's other half uses, such as the reader control, process codes and two path strings.
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit Dispose, and are skipped if the container
        ' was never created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in every case, so the form's own resources are still released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected mReaderCtrl As M5eControl
    ''' <summary>
    ''' SortedList keeps these entries in ascending integer key order.
    ''' </summary>
    Protected mProcCodes As SortedList(Of Integer, ProcessCodes)
    Private cathedralTabPage As TabPage
    Private isOKClicked As Boolean
    Private validator As FormValidator
    Private SOCDBOptionsInstallationPath As String
    Private SOCDBOptionsConfigurationPath As String
End Class
