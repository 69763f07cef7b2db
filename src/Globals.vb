''' <summary>
''' Holds state shared across the Inventor add-in and a few helpers that use it. AddInClientID reads
''' the add-in's client ID from the GUID attribute on StandardAddInServer. DisplayForm2 shows Form2
''' as a child of Inventor's main window, using WindowWrapper to turn that window's handle into an
''' owner. PictureDispConverter fills a PICTDESC layout from a .NET icon or bitmap and passes it to
''' OleCreatePictureIndirect to get a COM IPictureDisp. smallIcon is built through that converter
''' when the module is first initialized. g_inventorApplication must be assigned before DisplayForm2
''' runs.
''' </summary>
Module Globals

    Public g_inventorApplication As Inventor.Application
    Public briraRa_Lic_uniqueID As Object
    Public briraRa_Lic_Customer_uniqueID As Object
    Public briraRa_Lic_KeyFile As Boolean
    Public iseepar As String
    Public briraRa_Lic_status As Boolean = False
    Public briraRa_Lic_expiration As String = ""
    Public briraRa_Lic_validation As Boolean = False
    Public briraRa_Lic_KeyFileFULLfilenName As String = ""
    Public briraRa_AddinLicKEYpath As String = ""
    Public briraRa_Lic_LicenceKEY As String = ""
    Public briraRa_Addin_Locker As Boolean = True
    Public briraRa_CurrentSystemTime As String = ""
    Public iFXCDSetting As String = ""
    Public ilad As Integer = 0
    Public ilaad As Integer = 0
    Public ilapd As Integer = 0
    Public ilaup As Integer = 0
    Public LicenseUnlockKeyPeriod As Integer = 0
    Public ilaunkp As Integer = 0

    ''' <summary>
    ''' Built once, when the module is first initialized, through the Icon overload of
    ''' PictureDispConverter.
    ''' </summary>
    Private smallIcon As stdole.IPictureDisp = PictureDispConverter.ToIPictureDisp(My.Resources.MyIcon)

    Public Function AddInClientID() As String
        Dim clientId As String = ""
        Try
            ' The ID is the class's GUID attribute wrapped in braces, so a value X gives "{X}". If
            ' the attribute is missing, attributes(0) throws, the error is caught, and the result
            ' is an empty string.
            Dim addInType As System.Type = GetType(Global.eltaNia.eltaNia.StandardAddInServer)
            ' Passing False means only an attribute declared directly on that class is found, not
            ' one on a base class.
            Dim attributes() As Object = addInType.GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), False)
            Dim guidAttr As System.Runtime.InteropServices.GuidAttribute = CType(attributes(0), System.Runtime.InteropServices.GuidAttribute)
            clientId = "{" & guidAttr.Value & "}"
        Catch ex As Exception
        End Try
        Return clientId
    End Function

    Public Sub DisplayForm()

    End Sub

    Public Sub DisplayForm2()

        Dim newForm As New Form2

        ' With Inventor's frame as the owner, the form stays above Inventor's window and is
        ' minimized along with it.
        newForm.Show(New WindowWrapper(CType(g_inventorApplication.MainFrameHWND, IntPtr)))

    End Sub

    ''' <summary>
    ''' Adapts a raw window handle to IWin32Window so it can be passed to Form.Show as the owner.
    ''' </summary>
    Public Class WindowWrapper
        Implements System.Windows.Forms.IWin32Window
        Public Sub New(ByVal handle As IntPtr)
            _hwnd = handle
        End Sub

        Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
            Get
                Return _hwnd
            End Get
        End Property
        Private _hwnd As IntPtr
    End Class

    '---------------------------------------------------------------------------------------
    ' Procedure : PictureDispConverter
    ' Purpose   : To convert a standard bitmap or icon to a PictureDisp object.
    '---------------------------------------------------------------------------------------
    '
    Public NotInheritable Class PictureDispConverter

        ''' <summary>
        ''' With PreserveSig False, a failing HRESULT raises an exception, and the interface the
        ''' call returns becomes the function's return value.
        ''' </summary>
        <System.Runtime.InteropServices.DllImport("OleAut32.dll", EntryPoint:="OleCreatePictureIndirect", ExactSpelling:=True, PreserveSig:=False)>
        Private Shared Function OleCreatePictureIndirect(<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.AsAny)> ByVal picdesc As Object, ByRef iid As System.Guid, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> ByVal fOwn As Boolean) As stdole.IPictureDisp
        End Function

        ''' <summary>
        ''' The IID of IPictureDisp, passed by reference as the interface requested from
        ''' OleCreatePictureIndirect.
        ''' </summary>
        Private Shared iPictureDispGuid As System.Guid = GetType(stdole.IPictureDisp).GUID

#Region "Conversion"

        ''' <summary>
        ''' Passing fOwn True makes the picture object take ownership of the handle and destroy it
        ''' when the picture is released.
        ''' </summary>
        Public Shared Function ToIPictureDisp(ByVal icon As System.Drawing.Icon) As stdole.IPictureDisp
            Dim pictIcon As PICTDESC.Icon

            ' Create the PICTDESC
            pictIcon = New PICTDESC.Icon(icon)

            ' Create the COM IPictureDisp Interface
            Return OleCreatePictureIndirect(pictIcon, iPictureDispGuid, True)

        End Function

        Public Shared Function ToIPictureDisp(ByVal bmp As System.Drawing.Bitmap) As stdole.IPictureDisp
            Dim pictBitmap As PICTDESC.Bitmap
            ' Create the PICTDESC
            pictBitmap = New PICTDESC.Bitmap(bmp)
            ' Create the COM IPictureDisp Interface
            Return OleCreatePictureIndirect(pictBitmap, iPictureDispGuid, True)
        End Function
#End Region

#Region "PICTDESC"
        ''' <summary>
        ''' The nested classes are marshaled AsAny as PICTDESC. Sequential layout keeps their fields
        ''' in the order OLE reads them: the size, then the type, then the fields for that type.
        ''' </summary>
        Private NotInheritable Class PICTDESC

            Public Const PICTYPE_BITMAP As Short = 1
            Public Const PICTYPE_ICON As Short = 3

            Private Sub New()
            End Sub

#Region "Icon"
            <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> Public Class Icon
                Friend Sub New(ByVal icon As System.Drawing.Icon)
                    Me.picType = PICTYPE_ICON
                    ' The icon is first drawn to a bitmap, and a new HICON is created from it. The
                    ' picture then owns that handle.
                    Me.hicon = icon.ToBitmap.GetHicon
                End Sub
                ''' <summary>
                ''' Must hold the marshaled size of this class itself. OLE uses it to check which
                ''' structure it was given.
                ''' </summary>
                Friend cbSizeOfStruct As Integer = System.Runtime.InteropServices.Marshal.SizeOf(GetType(Icon))
                Friend picType As Integer
                Friend hicon As IntPtr = IntPtr.Zero
                ''' <summary>
                ''' Padding that keeps this variant the length OLE reads for the structure.
                ''' </summary>
                Friend unused1 As Integer
                Friend unused2 As Integer
            End Class

#End Region

#Region "Bitmap"
            <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> Public Class Bitmap
                Friend Sub New(ByVal bitmap As System.Drawing.Bitmap)
                    Me.picType = PICTYPE_BITMAP
                    ' GetHbitmap creates a new GDI bitmap, whose ownership passes to the picture
                    ' because fOwn is True.
                    Me.hbitmap = bitmap.GetHbitmap
                End Sub
                Friend cbSizeOfStruct As Integer = System.Runtime.InteropServices.Marshal.SizeOf(GetType(Bitmap))
                Friend picType As Integer
                Friend hbitmap As IntPtr = IntPtr.Zero
                ''' <summary>
                ''' Left as zero, so no palette is supplied with the bitmap.
                ''' </summary>
                Friend hpal As IntPtr = IntPtr.Zero
                Friend unused As Integer
            End Class

#End Region
        End Class
#End Region

    End Class
End Module
