' Defines an abstract layout component tied to a document and a view, with a channel for reporting
' progress. Subclasses implement PerformLayout and RemoveNetwork. Assigning a different Document
' calls RemoveNetwork, so any state built for the old document is discarded. Progress reports go
' through RaiseProgress, which fills one shared event-args object and passes it to OnProgress.
' OnProgress then invokes the handlers stored by the Progress event's AddHandler.
Option Strict On
Option Explicit On
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.CompilerServices

Imports MimeVex.GoWeb.Geometry
Imports MimeVex.GoWeb

Namespace GoWeb.Layout
    <Serializable()> Public MustInherit Class GoLayout
        Inherits System.ComponentModel.Component
        ''' <summary>
        ''' The document being laid out; changing it through the Document property triggers
        ''' RemoveNetwork.
        ''' </summary>
        Private myDocument As GoDocument
        ''' <summary>
        ''' Excluded from serialization, so a deserialized layout has no view until View is assigned
        ''' again.
        ''' </summary>
        <NonSerialized()> Private myView As GoView
        ''' <summary>
        ''' One args instance is reused by every RaiseProgress call, so a handler that keeps a
        ''' reference will see its values overwritten by the next report.
        ''' </summary>
        Private myEventArgs As New GoLayoutProgressEventArgs(0, "")

        ' Methods
        Public MustOverride Sub PerformLayout()

        Protected MustOverride Sub RemoveNetwork()

        ' Event protocol
        Private Delegate Sub ProgressHandler(ByVal e As GoLayoutProgressEventArgs)

        ' Invoke method
        Protected Overridable Sub OnProgress(ByVal evt As GoLayoutProgressEventArgs)
            ' Copying the field to a local means a concurrent RemoveHandler cannot clear it
            ' between the Nothing check and the call.
            Dim handler As GoLayoutProgressEventHandler = hp
            If Not (handler Is Nothing) Then
                handler.Invoke(Me, evt)
            End If
        End Sub

        ' Non-Overridable method
        Public Sub RaiseProgress(ByVal done As Single)
            Me.RaiseProgress(done, "")
        End Sub

        ' Overridable method
        Public Overridable Sub RaiseProgress(ByVal done As Single, ByVal msg As String)
            myEventArgs.Progress = done
            myEventArgs.Message = msg
            Me.OnProgress(myEventArgs)
        End Sub

        ''' <summary>
        ''' Delegate chain built by the Progress event's accessors; OnProgress invokes this field
        ''' directly rather than going through RaiseEvent.
        ''' </summary>
        Private hp As GoLayoutProgressEventHandler
        Public Custom Event Progress As GoLayoutProgressEventHandler
            <MethodImpl(MethodImplOptions.Synchronized)> _
            AddHandler(ByVal value As GoLayoutProgressEventHandler)
                ' Synchronized locks on this instance, so concurrent adds and removes do not lose
                ' a handler; combining with a Nothing hp yields value itself.
                hp = CType([Delegate].Combine(hp, value), GoLayoutProgressEventHandler)
            End AddHandler
            <MethodImpl(MethodImplOptions.Synchronized)> _
            RemoveHandler(ByVal value As GoLayoutProgressEventHandler)
                hp = CType([Delegate].Remove(hp, value), GoLayoutProgressEventHandler)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As GoLayoutProgressEventArgs)
            End RaiseEvent
        End Event

        <Browsable(False)> Public Overridable Property Document() As GoDocument
            Get
                Return myDocument
            End Get
            Set(ByVal value As GoDocument)
                ' Reference comparison: assigning the same document again does not call
                ' RemoveNetwork.
                If (myDocument IsNot value) Then
                    myDocument = value
                    Me.RemoveNetwork()
                End If
            End Set
        End Property
        Public Property View() As GoView
            Get
                Return myView
            End Get
            Set(ByVal value As GoView)
                myView = value
            End Set
        End Property
    End Class
End Namespace
