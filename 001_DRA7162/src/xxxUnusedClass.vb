' Declares an empty public class with no members.
Option Strict On
Option Explicit On
Public Class xxxUnusedClass
End Class
