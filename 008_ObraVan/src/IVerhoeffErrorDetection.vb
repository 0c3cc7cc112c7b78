Imports System.Runtime.InteropServices

''' <summary>
''' Verhoeff Error Detection Algorithm 
''' </summary>
<Guid("53937D9D-F5D6-4592-8C3F-25AE3D0226EE"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
Public Interface IVerhoeffErrorDetection

    ''' <summary>
    ''' Inserts check digit and returns actual check digit
    ''' </summary>
    <DispId(1)>
    Function insertCheck(ByRef a() As Integer) As Integer
    ''' <summary>
    ''' Appends the check digit to the source code
    ''' </summary>
    ''' <param name="pCode">The source code to modify</param>
    ''' <returns>The source code with the check appended</returns>
    <DispId(2)>
    Function insertCheck(ByVal pCode As String) As String
    ''' <summary>
    ''' Returns True if check digit is valid
    ''' </summary>
    ''' <param name="a">The code to validate</param>
    ''' <returns>True if check valid</returns>
    <DispId(3)>
    Function doCheck(ByVal a() As Integer) As Boolean
    ''' <summary>
    ''' Returns True if check digit is valid
    ''' </summary>
    ''' <param name="pCode">The code to validate</param>
    ''' <returns>True if check valid</returns>
    <DispId(4)>
    Function doCheck(ByVal pCode As String) As Boolean
End Interface
