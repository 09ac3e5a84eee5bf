' Main form setup: the constructor builds the designer controls, Dispose frees the designer's
' component container and then the base form, and four fields start empty or as an empty list.
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports Westwind.Utilities
Imports System.Xml.Serialization
Imports RenleTro.FTDI
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.CALVENEX.Comm
Imports RenleTro.RFID
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.RFID.ThingMagic.C1G2
Imports System.Runtime.InteropServices
Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

	Public Sub New() 'Constructor
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			' Sits in Finally so the base form is disposed even when freeing the components
			' throws.
			MyBase.Dispose(disposing)
		End Try
	End Sub

	Private mstrLatestLocalLog As String = Nothing
	Private mobjPriorLogonReply As StationLogOnReply = Nothing
	''' <summary>
	''' Created with the form, so this list is never Nothing unless other code replaces it.
	''' </summary>
	Private mlstRFIDTagsToRead As New List(Of RFIDTag)
	Private mobjPriorReadItem As RFIDItemBaseRecord = Nothing
End Class
