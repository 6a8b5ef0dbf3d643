Option Explicit On
Option Strict On

''' <summary>
''' Friend keeps these values inside this assembly; Const lets them appear in attribute arguments,
''' which accept only compile-time values.
''' </summary>
Friend Module modGUIDs
    '***************************************************************
    '* PUBLIC GUIDS FOR ALL PUBLIC COM CLASSES IN THIS LIBRARY
    '* DO NOT CHANGE THESE UNLESS YOU WANT TO CREATE A NEW COMPONENT
    '* WITH A NEW VERSION OF THIS COMPONENT WITH THESE MEMBERS
    '* ADDED, REMOVED, OR CHANGED. CHANGING ANY OF THIS RESULTS IN A
    '* NEW COMPONENT BY DEFN.
    '* NOTE THAT WE DO NOT DO MULTIPLE INTERFACES OF DIFFERENT NAMES
    '* MAKING INTERFACES PUBLIC DOES NOT GIVE THE ABILITY TO CREATE
    '* THEM IN VB6 DUE TO THEY ARE NOT UNIQUE PROG IDS AND CAN BE
    '* OVERRIDDEN
    '* If you ever need new GUIDs, use Tools/CreateGUID in Visual Studio
    '***************************************************************
    ' This GUID controls the component
    Friend Const ASSEMBLY_GUID As String = "A9A4AA9D-AD13-4163-9BAA-0CF0E8BA72E8"
    ' GUIDS for the publicly creatable classes (you need one of these
    ' for each)
    Friend Const COTWebLibClassId As String = "4930A898-5884-451E-BD46-BDB50579D872"
    ''' <summary>
    ''' Each class ID goes with its own interface ID; no two classes may share either value.
    ''' </summary>
    Friend Const COTWebLibInterfaceId As String = "98A6E37A-8016-4D56-B4E1-85CEAD0BBE9B"
    Friend Const CWebCommClassId As String = "BC1C97E5-9ABB-4C61-ABBE-4C542CB76CF4"
    Friend Const CWebCommInterfaceId As String = "CE3C5EE1-D6F0-40DE-A8E5-DAE39CBC5CBD"
End Module
