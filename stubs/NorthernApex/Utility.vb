' Stand-in for the maker's NorthernApex.Utility helpers (BlockingQueue, ByteReader, ByteWriter,
' ArrayEx) and the extension methods (module NorthernApex.UtilityExtensions), written from the
' calls in src/ (not the maker's code).
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Threading

Namespace NorthernApex.Utility

    ''' <summary>
    ''' A thread-safe queue that is also a WaitHandle: it is signalled while it holds at least one
    ''' item, so it can sit in WaitHandle.WaitAny beside other events. Items of a higher priority
    ''' are dequeued first; items of equal priority in the order they came.
    ''' </summary>
    Public Class BlockingQueue(Of T)
        Inherits WaitHandle

        Private Structure Entry
            Public Item As T
            Public Priority As Integer
        End Structure

        Private ReadOnly mLock As New Object
        Private ReadOnly mItems As New List(Of Entry)
        ' The queue's own wait handle is this event's handle: set while items are queued.
        Private ReadOnly mSignal As New ManualResetEvent(False)

        Public Sub New()
            MyBase.SafeWaitHandle = mSignal.SafeWaitHandle
        End Sub

        Public ReadOnly Property IsEmpty As Boolean
            Get
                SyncLock mLock
                    Return mItems.Count = 0
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Adds the item behind every queued item of the same or a higher priority.
        ''' </summary>
        Public Sub Enqueue(item As T, Optional priority As Integer = 0)
            SyncLock mLock
                Dim index As Integer = mItems.Count
                While index > 0 AndAlso mItems(index - 1).Priority < priority
                    index -= 1
                End While
                mItems.Insert(index, New Entry With {.Item = item, .Priority = priority})
                mSignal.Set()
                Monitor.PulseAll(mLock)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Removes and returns the first item, waiting for one while the queue is empty.
        ''' </summary>
        Public Function Dequeue() As T
            SyncLock mLock
                While mItems.Count = 0
                    Monitor.Wait(mLock)
                End While
                Dim first As Entry = mItems(0)
                mItems.RemoveAt(0)
                If mItems.Count = 0 Then mSignal.Reset()
                Return first.Item
            End SyncLock
        End Function

        Protected Overrides Sub Dispose(explicitDisposing As Boolean)
            ' The handle belongs to mSignal: detach it so that it is closed once, by mSignal.
            MyBase.SafeWaitHandle = Nothing
            If explicitDisposing Then mSignal.Dispose()
            MyBase.Dispose(explicitDisposing)
        End Sub
    End Class

    ''' <summary>
    ''' Reads values in order from a byte array; 16-bit values are stored high byte first.
    ''' Reading past the end throws EndOfStreamException.
    ''' </summary>
    Public Class ByteReader
        Private ReadOnly mBytes As Byte()
        Private mPosition As Integer

        Public Sub New(bytes As Byte())
            mBytes = If(bytes, New Byte() {})
        End Sub

        Public Function GetByte() As Byte
            If mPosition >= mBytes.Length Then Throw New EndOfStreamException()
            Dim b As Byte = mBytes(mPosition)
            mPosition += 1
            Return b
        End Function

        Public Function GetUInt16() As UInt16
            If mPosition + 2 > mBytes.Length Then Throw New EndOfStreamException()
            Dim value As UInt16 = CUShort((CInt(mBytes(mPosition)) << 8) Or mBytes(mPosition + 1))
            mPosition += 2
            Return value
        End Function
    End Class

    ''' <summary>
    ''' Collects 16-bit words as bytes, high byte first.
    ''' </summary>
    Public Class ByteWriter
        Private ReadOnly mBytes As New List(Of Byte)

        Public Sub Add(words As UInt16())
            If words Is Nothing Then Return
            For Each w As UInt16 In words
                mBytes.Add(CByte(w >> 8))
                mBytes.Add(CByte(w And &HFFUS))
            Next
        End Sub

        ''' <summary>
        ''' Same as Add for a list; a missing list adds nothing.
        ''' </summary>
        Public Sub WriteLowLevel(words As List(Of UInt16))
            If words Is Nothing Then Return
            Add(words.ToArray())
        End Sub

        Public Function AsBytes() As Byte()
            Return mBytes.ToArray()
        End Function

        Public ReadOnly Property Bytes As Byte()
            Get
                Return mBytes.ToArray()
            End Get
        End Property
    End Class

    Public NotInheritable Class ArrayEx
        Private Sub New()
        End Sub

        ''' <summary>
        ''' A copy of the array; Nothing stays Nothing.
        ''' </summary>
        Public Shared Function Clone(words As UInt16()) As UInt16()
            If words Is Nothing Then Return Nothing
            Return CType(words.Clone(), UInt16())
        End Function

        ''' <summary>
        ''' Each word as four upper-case hex digits after the prefix, joined by the separator:
        ''' {&amp;H1A, &amp;HFF00} with " " and "0x" gives "0x001A 0xFF00". Nothing gives "".
        ''' </summary>
        Public Shared Function AsString(words As UInt16(), separator As String, prefix As String) As String
            If words Is Nothing Then Return ""
            Dim sb As New StringBuilder()
            For i As Integer = 0 To words.Length - 1
                If i > 0 Then sb.Append(separator)
                sb.Append(prefix).Append(words(i).ToString("X4"))
            Next
            Return sb.ToString()
        End Function
    End Class

End Namespace

Namespace NorthernApex

    ''' <summary>
    ''' The helpers src calls on values. They sit in the root namespace NorthernApex, because src
    ''' calls them in files that import only NorthernApex. AsString(UInt16(), ...) and IsEmptyString
    ''' are extension methods. SafeObject is a plain function: Visual Basic binds no extension method
    ''' on a receiver typed Object, and an Object extension called by its bare name inside a class
    ''' binds to Me. Call it as SafeObject(x) with Imports NorthernApex, or
    ''' UtilityExtensions.SafeObject(x).
    ''' </summary>
    Public Module UtilityExtensions

        ''' <summary>
        ''' A copy that the caller may keep: a clone of an ICloneable value (arrays, EPC encodings,
        ''' strings), the value itself otherwise; Nothing stays Nothing.
        ''' </summary>
        Public Function SafeObject(value As Object) As Object
            Dim c As ICloneable = TryCast(value, ICloneable)
            If c IsNot Nothing Then Return c.Clone()
            Return value
        End Function

        <Extension>
        Public Function AsString(words As UInt16(), separator As String, prefix As String) As String
            Return Utility.ArrayEx.AsString(words, separator, prefix)
        End Function

        ''' <summary>
        ''' True for Nothing and "".
        ''' </summary>
        <Extension>
        Public Function IsEmptyString(value As String) As Boolean
            Return String.IsNullOrEmpty(value)
        End Function

        ''' <summary>
        ''' Turns on double buffering of a control (a form, say) to stop it flickering.
        ''' </summary>
        <Extension>
        Public Sub SetDoubleBuffer(control As System.Windows.Forms.Control)
            GetType(System.Windows.Forms.Control).GetProperty("DoubleBuffered", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic).SetValue(control, True, Nothing)
        End Sub

    End Module

End Namespace
