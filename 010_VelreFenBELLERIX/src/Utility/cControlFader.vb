Option Strict On
Option Explicit On

Imports System.Windows.Forms

Namespace Utility
''' <summary>
''' Implements a simple fader for a control, caller of constructor has to make sure
''' the control supports the changing of the height property.
''' </summary>
''' <remarks></remarks>
Public Class cControlFader
    ''' <summary>
    ''' Fader timer
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents Fader As New Timer

    ''' <summary>
    ''' Storage for ShowSize
    ''' </summary>
    ''' <remarks></remarks>
    Private MyShowSize As Integer = 100

    ''' <summary>
    ''' Size of the control set during showing
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ShowSize() As Integer
        Get
            Return MyShowSize
        End Get
        Set(ByVal value As Integer)
            MyShowSize = value
        End Set
    End Property

    ''' <summary>
    ''' Storage for HideSize
    ''' </summary>
    ''' <remarks></remarks>
    Private MyHideSize As Integer = 15

    ''' <summary>
    ''' Size of the control set during hiding
    ''' </summary>
    ''' <remarks></remarks>
    Public Property HideSize() As Integer
        Get
            Return MyHideSize
        End Get
        Set(ByVal value As Integer)
            MyHideSize = value
        End Set
    End Property

    ''' <summary>
    ''' Show immediate
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowImmediate()
        ' Sets the height at once but leaves FadeState and the timer alone, so a running fade
        ' carries on from the new height.
        Me.AttachedControl.Height = Me.ShowSize
        Me.RefreshControl()
    End Sub

    ''' <summary>
    ''' Shows log-area
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowLog()
        FadeState = eFadeState.FadingIn
        ' Windows Forms timer ticks run on the UI thread, and the real step rate is set by the
        ' system timer resolution rather than by this 2 ms. Each tick moves FadeStepping pixels.
        Fader.Interval = 2
        Fader.Enabled = True
    End Sub

    ''' <summary>
    ''' Hides log-area
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub HideLog()
        FadeState = eFadeState.FadingOut
        Fader.Interval = 2
        Fader.Enabled = True
    End Sub

    ''' <summary>
    ''' Hides log after delay
    ''' </summary>
    ''' <param name="Delay">delay before action</param>
    ''' <remarks></remarks>
    Public Sub HideLogDelayed(ByVal Delay As Integer)
        FadeState = eFadeState.Left
        ' Delay must be at least 1, because Timer.Interval rejects smaller values. The first tick
        ' after Delay calls HideLog, which resets the interval and starts fading out; a MouseEnter
        ' before then switches to FadingIn and cancels the pending hide.
        Fader.Interval = Delay
        Fader.Enabled = True
    End Sub

    ''' <summary>
    ''' Mouse is over the upper part of the display
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShowLog()
    End Sub

    ''' <summary>
    ''' Mouse leaves the upper part of the display
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        ' FadeState starts as FadingIn, the enum's zero value, so leave events are also ignored
        ' before any fade has run.
        If Me.FadeState = eFadeState.FadingIn Then
            'We are not interested in mouse moves when fader is in action
            Exit Sub
        End If
        ' Waits one second between the mouse leaving and the start of hiding.
        Me.HideLogDelayed(1000)
    End Sub

    ''' <summary>
    ''' Sets the desired behaviour to the control
    ''' </summary>
    ''' <param name="ControlToFade">Control to process</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef ControlToFade As Control)
        AttachedControl = ControlToFade
        ' These handlers are never removed, so the control keeps this fader reachable for as long
        ' as the control lives.
        AddHandler AttachedControl.MouseEnter, AddressOf Me.MouseEnter
        AddHandler AttachedControl.MouseLeave, AddressOf Me.MouseLeave
    End Sub

    ''' <summary>
    ''' Stores the ready to go control
    ''' </summary>
    ''' <remarks></remarks>
    Private AttachedControl As Control

    ''' <summary>
    ''' Current state
    ''' </summary>
    ''' <remarks></remarks>
    Private FadeState As eFadeState

    ''' <summary>
    ''' Stepping for fader
    ''' </summary>
    ''' <remarks></remarks>
    Private FadeStepping As Integer = 5

    ''' <summary>
    ''' Fader Timer tick
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Fader_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Fader.Tick
        Select Case FadeState
            Case eFadeState.FadingIn
                ' We expand
                If AttachedControl.Height + FadeStepping > ShowSize Then
                    AttachedControl.Height = ShowSize
                Else
                    AttachedControl.Height += FadeStepping
                End If
                RefreshControl()
                If AttachedControl.Height = ShowSize Then
                    Me.FadeState = eFadeState.Show
                    Fader.Enabled = False
                End If

            Case eFadeState.FadingOut
                ' We close
                If AttachedControl.Height - FadeStepping < HideSize Then
                    AttachedControl.Height = HideSize
                Else
                    AttachedControl.Height -= FadeStepping
                End If
                RefreshControl()
                If Me.FadeState = eFadeState.FadingOut AndAlso AttachedControl.Height = HideSize Then
                    Me.FadeState = eFadeState.Hidden
                    Fader.Enabled = False
                End If

            Case eFadeState.Left
                ' Mouse is leaving
                Me.HideLog()

        End Select
    End Sub

    ''' <summary>
    ''' Refresh control and application
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshControl()
        AttachedControl.Refresh()
        ' DoEvents processes pending messages inside the tick, so mouse handlers can run here and
        ' change FadeState before this tick ends.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Defines all possible states of the Control
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum eFadeState
        ''' <summary>
        ''' Currenty showing but not fully expanded
        ''' </summary>
        ''' <remarks></remarks>
        FadingIn

        ''' <summary>
        ''' Shows whole log
        ''' </summary>
        ''' <remarks></remarks>
        Show

        ''' <summary>
        ''' Mouse left
        ''' </summary>
        ''' <remarks></remarks>
        Left

        ''' <summary>
        ''' Currently hiding
        ''' </summary>
        ''' <remarks></remarks>
        FadingOut

        ''' <summary>
        ''' Log hidden from the user
        ''' </summary>
        ''' <remarks></remarks>
        Hidden
    End Enum

End Class
End Namespace
