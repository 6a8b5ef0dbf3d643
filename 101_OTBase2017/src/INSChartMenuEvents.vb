Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' The nested enuChartRightClick values are implicit and count from 0 in declaration order:
''' enuChartRightClickMain is 0 and enuStopsRightClick is 8.
''' </summary>
<Guid("C03DA4BD-D49F-4D21-9671-7C6BE37B5762")> Public Interface INSChartMenuEvents
	''' Menu to be executed when an option is selected from the menu
	<Guid("2F2F2168-ED47-4A67-AB43-9D0F9F40FBD0")> Enum enuChartRightClick
		enuChartRightClickMain
		enuChartRightClickTemplates
		enuChartRightClickTimeFrame
		enuChartRightClickLockLeftDate
		enuChartRightClickSymbol
		enuChartRightClickSynchronization
		enuChartRightClickAutoScale
        ''' <summary>
        ''' Add new menus after enuStopsRightClick; inserting one earlier renumbers every later
        ''' member and changes the meaning of any number already passed or stored.
        ''' </summary>
        enuChevronRightClick
        enuStopsRightClick
    End Enum
	
	''' This function is called by OTBase when the user activates the right mouse button within
	'''   the Inside Graph class. First, create and show your menu from the caller who's main site
	'''   is indeed the Inside Graph. Upon return, check the selected menu and string and execute
	'''   your intended code.
    Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)
End Interface
