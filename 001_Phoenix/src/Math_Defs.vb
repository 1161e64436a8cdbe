Module Math_Defs
    ''' <summary>
    ''' Nothing until a ReDim sizes it.
    ''' </summary>
    Public fitcurve() As Double
    Public Calc_Counter As Byte


    'used by integration
    Public Const MaxNoCalcs As Byte = 32

    Public Type_of_Fit As Integer

    'peak pos array used by PeakFind
    Public peak_pos(256) As Integer

    ''' <summary>
    ''' The upper bound of 32 gives 33 slots (0 to 32), one more than MaxNoCalcs. No CALC_ code is
    ''' 0, so an empty slot matches no calculation.
    ''' </summary>
    Public Calc_Table(32) As Byte

    Public Const CALC_SSG As Byte = 1
    Public Const CALC_DSG As Byte = 2
    Public Const CALC_SBN As Byte = 3
    Public Const CALC_SAA As Byte = 4
    Public Const CALC_FFF As Byte = 5
    Public Const CALC_COR As Byte = 6
    Public Const CALC_DIF As Byte = 7
    Public Const CALC_ITG As Byte = 8
    Public Const CALC_GEN As Byte = 9
    Public Const CALC_FFT As Byte = 10
    Public Const CALC_CMP As Byte = 11
    Public Const CALC_BAG As Byte = 12
    Public Const CALC_DSM As Byte = 13
    Public Const CALC_POL As Byte = 14
    Public Const CALC_GUI As Byte = 15
    Public Const CALC_POR As Byte = 16
    Public Const CALC_INV As Byte = 17
    Public Const CALC_EXP As Byte = 18
    Public Const CALC_ITP As Byte = 19
    Public Const CALC_INT As Byte = 20
    Public Const CALC_LNF As Byte = 21
    Public Const CALC_PKF As Byte = 22

    ''' <summary>
    ''' Savitzky-Golay smoothing (deriv 0) or derivative of window views into the data of window 0:
    ''' left and right points around each channel of Minch..Maxch, polynomial of the given order.
    ''' ok is False when the channels are fewer than the points.
    ''' </summary>
    Public Sub SVG_Smooth(ByVal views As Byte, ByVal Minch As Integer, ByVal Maxch As Integer, ByVal left As Byte, ByVal right As Byte, ByVal order As Byte, ByVal deriv As Byte, ByRef ok As Boolean)
        ok = Maxch - Minch >= CInt(left) + right
        If Not ok Then
            MsgBox("More data points (left + right) than channels!", MsgBoxStyle.Exclamation, " Invalid Parameter")
            Exit Sub
        End If
        Calc_Store(SG_Filter(Calc_Source(views), Minch, Maxch, left, right, order, deriv), Minch, Maxch)
    End Sub

    ''' <summary>
    ''' Derivative of the active window into window 0 (CALC_DIF): the central difference, a line
    ''' through one point on each side. Its menu item is disabled.
    ''' </summary>
    Public Sub Diff_Calc()
        Dim views As Byte = MdiMain.ActiveMdiChild.Tag
        Dim ok As Boolean
        SVG_Smooth(views, child_property(views).min_chan, child_property(views).max_chan, 1, 1, 1, 1, ok)
        If ok Then Calc_Show(views, CALC_DIF)
    End Sub

End Module
