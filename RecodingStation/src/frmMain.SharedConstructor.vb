' Registers the CALVENEX tag factories and creates the shared reason-code lists once, before the
' first frmMain instance is built or a shared member is read.
Imports RenleTro.CabineTRACK
Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.CALVENEX.Comm
Imports RenleTro.FTDI
Imports RenleTro.RFID

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Fields and Constructor"

    Private WithEvents chkSelectAll As System.Windows.Forms.CheckBox
    Private WithEvents chkShareCode As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Kept sorted by its string key; adding a key that is already present throws
    ''' ArgumentException.
    ''' </summary>
    Private Shared m_recodeReasonCodes As SortedList(Of String, Globals.CodeInfo)

    Private Shared m_initializeReasonCodes As SortedList(Of String, Globals.CodeInfo)

    Shared Sub New()
        'Initialize static members.
        CALVENEX128Factory.Register()
        CALVENEX96Factory.Register()
        CALVENEXPlacardFactory.Register()
        CALVENEXEmployeeFactory.Register()
        CALVENEXBayTagFactory.Register()
        ' Both lists start empty here and are shared by every form instance.
        m_recodeReasonCodes = New SortedList(Of String, Globals.CodeInfo)
        m_initializeReasonCodes = New SortedList(Of String, Globals.CodeInfo)
    End Sub
#End Region

End Class
