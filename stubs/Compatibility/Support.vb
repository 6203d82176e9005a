' Stand-in for IconToIPicture of the VB6 compatibility library, which is not to be had here:
' it turns a .NET Icon into the OLE picture (stdole.IPictureDisp) that the host's API takes.
Imports System.Drawing

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support
        Public Function IconToIPicture(ByVal icon As Icon) As stdole.IPictureDisp
            Return New IconPicture(icon)
        End Function
    End Module

    ''' <summary>
    ''' An icon seen as an OLE picture, from the icon's own handle and size. OLE gives the size
    ''' in HIMETRIC units (hundredths of a millimetre), at 96 pixels to the inch.
    ''' </summary>
    Friend Class IconPicture
        Implements stdole.IPictureDisp

        Private Const PICTYPE_ICON As Short = 3
        Private ReadOnly m_icon As Icon

        Public Sub New(ByVal icon As Icon)
            m_icon = icon
        End Sub

        Public ReadOnly Property Handle() As Integer Implements stdole.IPictureDisp.Handle
            Get
                Return m_icon.Handle.ToInt32()
            End Get
        End Property

        Public Property hPal() As Integer Implements stdole.IPictureDisp.hPal

        Public ReadOnly Property Type() As Short Implements stdole.IPictureDisp.Type
            Get
                Return PICTYPE_ICON
            End Get
        End Property

        Public ReadOnly Property Width() As Integer Implements stdole.IPictureDisp.Width
            Get
                Return m_icon.Width * 2540 \ 96
            End Get
        End Property

        Public ReadOnly Property Height() As Integer Implements stdole.IPictureDisp.Height
            Get
                Return m_icon.Height * 2540 \ 96
            End Get
        End Property

        Public Sub Render(ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, _
                          ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal cxSrc As Integer, ByVal cySrc As Integer, _
                          ByVal prcWBounds As IntPtr) Implements stdole.IPictureDisp.Render
            Using g As Graphics = Graphics.FromHdc(New IntPtr(hdc))
                g.DrawIcon(m_icon, New Rectangle(x, y, cx, cy))
            End Using
        End Sub
    End Class

End Namespace
