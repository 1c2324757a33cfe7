' Slides, rolls or fades a WinForms window into or out of view using the Win32 AnimateWindow
' function. animateForm turns three enum choices into one flag word and passes it with the form's
' handle. Before animating, it moves the form to the bottom-right corner of the primary screen's
' working area and keeps the form's size. The flags are added together, which works because each
' constant is a separate bit and each Select adds at most one combination.
Imports Microsoft.Win32

Module modLuAnimateForm

    ''' <summary>
    ''' ROLL_FORM_SIDE maps to no effect flag, so AnimateWindow uses its default roll animation.
    ''' </summary>
    Public Enum windowAnimationEffect
        DIM_FORM
        ROLL_FORM_SIDE
        ROLL_FORM_MIDLLE
        MOVE_FORM
    End Enum
    ''' <summary>
    ''' Compass-style directions; animateForm turns each one into one or two AW_HOR_* or AW_VER_*
    ''' flags.
    ''' </summary>
    Public Enum windowAnimationDirection
        N
        NO
        O
        SO
        S
        SW
        W
        NW
    End Enum
    ''' <summary>
    ''' FADE_IN shows and activates the window through AW_ACTIVATE, and FADE_OUT hides it through
    ''' AW_HIDE, whatever effect is chosen.
    ''' </summary>
    Public Enum formAnimationKind
        FADE_IN
        FADE_OUT
    End Enum
    ''' <summary>
    ''' animateForm discards the result, so a failed animation goes unnoticed.
    ''' </summary>
    Private Declare Function AnimateWindow Lib "user32" _
            (ByVal hwnd As Int32, ByVal Time As Int32, _
            ByVal Flags As Int32) As Int32
    Public Const AW_ACTIVATE As Int32 = &H20000
    Public Const AW_BLEND As Int32 = &H80000
    Public Const AW_CENTER As Int32 = &H10
    Public Const AW_SLIDE As Int32 = &H40000
    Public Const AW_HIDE As Int32 = &H10000
    Public Const AW_HOR_POSITIVE As Int32 = &H1
    Public Const AW_HOR_NEGATIVE As Int32 = &H2
    Public Const AW_VER_POSITIVE As Int32 = &H4
    Public Const AW_VER_NEGATIVE As Int32 = &H8
    Public Const WM_PAINT As Int32 = &HF

    Public Sub animateForm(window As System.Windows.Forms.Form, animationKind As formAnimationKind, effect As windowAnimationEffect, direction As windowAnimationDirection, duration_ms As Int32)
        Dim iFlag As Int32 = 0
        ' Example: a working area ending at (1920, 1040) and a 300×200 form give Left 1620 and Top
        ' 840.
        window.Bounds = New Rectangle(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Right - window.Width, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Bottom - window.Height, window.Width, window.Height)
        Select Case animationKind
            Case formAnimationKind.FADE_IN
                iFlag = iFlag + AW_ACTIVATE
            Case formAnimationKind.FADE_OUT
                iFlag = iFlag + AW_HIDE
        End Select
        Select Case effect
            Case windowAnimationEffect.ROLL_FORM_SIDE
                iFlag = iFlag + 0
            Case windowAnimationEffect.ROLL_FORM_MIDLLE
                iFlag = iFlag + AW_CENTER
            Case windowAnimationEffect.MOVE_FORM
                iFlag = iFlag + AW_SLIDE
            Case windowAnimationEffect.DIM_FORM
                iFlag = iFlag + AW_BLEND
        End Select
        ' Diagonals add one vertical and one horizontal flag, for example NO = AW_VER_NEGATIVE +
        ' AW_HOR_POSITIVE. Direction is ignored with AW_CENTER or AW_BLEND.
        Select Case direction
            Case windowAnimationDirection.N
                iFlag = iFlag + AW_VER_NEGATIVE
            Case windowAnimationDirection.NO
                iFlag = iFlag + AW_VER_NEGATIVE + AW_HOR_POSITIVE
            Case windowAnimationDirection.O
                iFlag = iFlag + AW_HOR_POSITIVE
            Case windowAnimationDirection.SO
                iFlag = iFlag + AW_VER_POSITIVE + AW_HOR_POSITIVE
            Case windowAnimationDirection.S
                iFlag = iFlag + AW_VER_POSITIVE
            Case windowAnimationDirection.SW
                iFlag = iFlag + AW_VER_POSITIVE + AW_HOR_NEGATIVE
            Case windowAnimationDirection.W
                iFlag = iFlag + AW_HOR_NEGATIVE
            Case windowAnimationDirection.NW
                iFlag = iFlag + AW_VER_NEGATIVE + AW_HOR_NEGATIVE
        End Select
        ' Example: FADE_IN with MOVE_FORM and S gives &H20000 + &H40000 + &H4 = &H60004, which
        ' slides the window in downward.
        AnimateWindow(window.Handle.ToInt32(), duration_ms, iFlag)
    End Sub

End Module
