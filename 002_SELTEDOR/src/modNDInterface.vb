Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D

Module modNDInterface

#Region "System Metrics Declarations"
    Public Declare Function GetDeviceCaps Lib "gdi32" (ByVal hDC As Long, ByVal nIndex As Long) As Long

    Private Const LOGPIXELSX As Long = 88    '/* Logical pixels/inch in X                   */
    Private Const LOGPIXELSY As Long = 90    '/* Logical pixels/inch in Y                   */

    ''' <summary>
    ''' 96 DPI is the Windows baseline for 100% scaling.
    ''' </summary>
    Public Const WINDOWSDPI_NORMAL As Integer = 96
#End Region

#Region "Label sizing"
    ''' <summary>
    ''' This procedure will set the font of the given label to the size required to fit
    ''' the whole text in the smallest readable size.
    ''' </summary>
    ''' <param name="label">The label to adjust.</param>
    ''' <param name="maxWidth">If provided, this indicates the maximum width the label can be.</param>
    ''' <returns>True if sizing was successful.</returns>
    ''' <remarks>This procedure should be run after all changes to the label are final.</remarks>
    Public Function Interface_AdjustLabelFont(ByRef label As Label, Optional ByRef maxWidth As Integer = 0) As Boolean
        Dim retval As Boolean = True

        Try
            Dim labelText As String = label.Text
            Dim iLabelWidth As Integer = label.Width
            Dim iLabelHeight As Integer = label.Height

            ' maxWidth only narrows the limit; 0, a negative value or one wider than the label
            ' leaves the label's own width in force.
            If (maxWidth > 0) AndAlso (maxWidth < iLabelWidth) Then
                iLabelWidth = maxWidth
            End If

            ' Empty text or a zero-sized label leaves the font unchanged and still returns True.
            If labelText.Length > 0 AndAlso iLabelWidth > 0 AndAlso iLabelHeight > 0 Then
                Dim fontSize As Single = label.Font.Size
                Dim fontSizeTest As Single = fontSize
                Dim g As Graphics = label.CreateGraphics
                Dim format As New StringFormat()
                ' NoClip lets the measured bounds extend past the client rectangle, so any
                ' overflow shows up in the width and height tested below.
                format.FormatFlags = StringFormatFlags.NoClip
                Dim ranges() As CharacterRange = {New CharacterRange(0, labelText.Length)}
                format.SetMeasurableCharacterRanges(ranges)

                ' Test label.Width
                Dim keepTesting As Boolean = True
                ' Steps down 0.25 pt at a time from the current size, so the font only ever
                ' shrinks; a 9 pt label that first fits at 8 pt takes five measurements (9, 8.75,
                ' 8.5, 8.25, 8).
                While keepTesting
                    Dim font As New Font(label.Font.FontFamily, fontSizeTest, label.Font.Style)
                    Dim regions() As Region = g.MeasureCharacterRanges(labelText, font, label.ClientRectangle, format)
                    font.Dispose()
                    If regions(0) IsNot Nothing Then
                        Dim measureRect As RectangleF = regions(0).GetBounds(g)
                        If (measureRect.Width <= iLabelWidth) AndAlso (measureRect.Height <= iLabelHeight) Then
                            keepTesting = False
                        ElseIf fontSizeTest <= 4 Then
                            keepTesting = False
                            retval = False
                        Else
                            fontSizeTest -= 0.25
                        End If
                    Else
                        keepTesting = False
                    End If
                    For Each rgn As Region In regions
                        If rgn IsNot Nothing Then rgn.Dispose()
                    Next
                End While
                g.Dispose()

                ' The new font is built from the family, size and the label's existing style.
                If fontSizeTest < fontSize Then
                    label.Font = New Font(label.Font.FontFamily, fontSizeTest, label.Font.Style)
                End If
            End If
        Catch ex As Exception
            retval = False
        End Try

        Return retval
    End Function
#End Region

#Region "DPI"
    ''' <summary>
    ''' Reads AppliedDPI from the current user's registry and returns 0 when the value is absent or
    ''' the read fails, so callers need a fallback such as WINDOWSDPI_NORMAL.
    ''' </summary>
    Public Function Interface_GetWindowsDPI(hDC As Long) As Integer
        Dim dpi As Integer = 0
        Try
            Dim value As Object = Nothing
            Dim valueString As String = ""
            Dim registry As New clsNDRegistry
            registry.ReadValue(registry.HKeyCurrentUser, "Control Panel\\Desktop\\WindowMetrics", "AppliedDPI", value, Nothing, valueString)
            If value IsNot Nothing Then
                dpi = CInt(value)
            End If
        Catch ex As Exception

        End Try

        Return dpi
    End Function
#End Region

#Region "Redraw Functions"
    Private Const WM_SETREDRAW = 11
    Public Declare Function SendMessageHM Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lParam As String) As Integer

    ''' <summary>
    ''' While redraw is off the window does not repaint, so every call that disables it must be
    ''' followed by one that enables it again.
    ''' </summary>
    Public Sub Interface_SetWindowRedraw(windowHandle As IntPtr, enableRedraw As Boolean)
        SendMessageHM(windowHandle, WM_SETREDRAW, CType(enableRedraw, IntPtr), CType(IntPtr.Zero, String))
    End Sub
#End Region

End Module
