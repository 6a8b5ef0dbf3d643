Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
''' <summary>
''' The Guid fixes this interface's COM identity. Keep it and the member order for graphs and
''' pictures already built. Per the rule above, every coordinate argument here, including Ori_X,
''' Ori_Y, Width and Height, is in pixels.
''' </summary>
<Guid("02CBBF7E-237E-44C6-9767-47A6B361C9F2")> _
Public Interface IOTGraph

    ' OTGraph object
    '
    ' Description:
    '   OTGraph is the drawing object upon which more specialized graphs are built.
    '
    ' Comments: 
    '   One must remember that the designer is using units of measure which are not
    '   usable by other portions of the system.
    '      The designer is working in terms of twips and other designer units
    '      specific to the designer.
    '      FROM THIS POINT ON ALL OTGRAPH OBJECTS MUST BE IN TERMS OF PIXELS AND NO OTHER!!!
    '      The designer will always aim to insure that their object conform to pixels and not
    '      some other unit.  THE REASON BEING THAT IN THE END ANY PICTURE OBJECT WILL
    '      DEAL ONLY IN PIXELS AND NO OTHER!

    ' Implementation
    '   To understand how to build OTGraph objects, one must pay specific attention
    '   to all of the methods and properties that must implemented by the object and
    '   how these elements relate to one another.
    '
    '   There are the them of three classes of objects involved.
    '       1. The first is the object to which the graph will be applied - 
    '           say for instance a stock symbol.
    '       2. The second class of objects are the picture objects such as OTChart or
    '           eventually any other report object, including your own.
    '           These objects are the canvases.  They all must implement the interface
    '           IOTPicture.  Briefly, they provide implementation for the movable
    '           coordinate system upon which a "drawing/graph object" can be built.
    '           Specifically they provide the current dimensions of the screen pixels
    '           and the coordinate system currently in use.
    '       3. The third class of object is the drawing object itself.  Concretely it
    '           is a class which implements the IOTGraph interface.
    '
    ' Relationship between the three elements:
    '   An object is here to be graphed.  It could be a symbol such as ATT, DELL, GE.
    '   Therefore the object is a data source of some type.  -----NO DATA IS TIMESERIES
    '   DRAWING IS.  This class is referred to as the OTDataSource (DS).  MORE THAN
    '   ONE DRAWING OBJECT CAN BE APPLIED TO A DS BUT ONLY ONE DS CAN BE DRAWN TO A
    '   MOVABLE COORDINATE SYSTEM, VIA THE DRAWING OBJECT IOTGRAPH.  IN THIS CASE THE
    '   MOVABLE SYSTEM IS FOUND IN THE CLASS OTSubChart (SC).   Therefore DS <-> SC. The
    '   drawing object OTGraph is the third element.  An OTGraph object draws within an
    '   SC frame and bases its drawing methods upon the SC's movable coordinate system.
    '   THAT IS EVERY OTGRAPH OBJECT MUST STORE AS MEMBER VARIABLES OF ITS CLASS
    '
    '       A. A reference to a DS
    '       B. A reference to an SC


    ' Initialize
    ' Args:
    '   oPicture = Specific picture (i.e. canvas) where this graph is to be displayed
    '   oDataObject = reference to the NSDP if needed.
    '       Pointer to the DP from where this calculation is to
    '       get its values.  This variable is mostly used to keep the
    '       DP so that we know which DP this calculation originated with.
    Sub Initialize(ByVal oPicture As IOTPicture, _
                   ByVal oGraphManager As IOTGraphManager, _
                   ByVal oDP As IOTDP)

    ' Terminate (Object Kill)
    ' Purpose:
    '   Titenate() is a kill function. Its purpose is to terminate the current
    '   OTGraph object so as to make it ready for re-use at some later time.
    '   One must understand that Terminate() satisfies the need for a kill
    '   function and at the same time does not introduce the need for a special
    '   object collector.  In other words by not invoking terminate() non-useful
    '   data members will be terminated in the traditional fashion.  That is at
    '   the time of the object's delete. Consequently, extending Terminate() by
    '   overloading it is not possible.  If one wishes to do any extra termination
    '   work, he must override the Delete() function which will then invoke
    '   OTGraph:Terminate().

    '   To statisfy the terminal processing needs of different objects, we have
    '   two overridable Terminate functions. The first OTGraph.Terminate() which
    '   will do all of the base classes processing and an overriding virtual
    '   function called OTGraph.OTGraph_Terminate.  Please note that the base
    '   class always initialize these two methods to empty functions. When the
    '   designer overrides them, he merely adds his termination cleanup functions
    '   after having made sure that he invokes the OTGraph_Terminate() before
    '   he executes the OTGraph.Terminate(). The reverse is true for The 
    '   OTGraph_Initialize() and OTGraph.Initialize() Functions.

    '   Furthmore, Terminate() has strong relationship with Initialize() for in
    '   reality they are the bread and butter termination and initialization for
    '   OTGraph. Non-speciweek data members should only be managed with these
    '   two functions. That is any data-members that are always defined in the
    '   same fashion and which represent an overhead such as data objects that
    '   are used to calculate values or flags used to control status should be
    '   treated by the class and therefore should be manipulated by Terminate()
    '   and Initialize().

    ' The following table shows what most standard compliant graphs should
    ' implement as code functionality.

    Sub Terminate()

    ' Draw
    ' Purpose:
    '   A single function which encapsulates the basic drawing invocations.
    '   The reason being that should there be additional drawing methods such
    '   as setting up or finishing up, they can be invoked once here.

    '   This function is also unique in the graph system based as it will either
    '   delegate its craw request to the GraphManager by invoking the Drawing
    '   method of the SubChart or assume the design by returning a status of FLASE.
    '   One might ask what process will plot the design mode OTGraph objects.
    '   In NovaII, we reformed Fist System by implementing a Draw function
    '   which returns by reference a boolean which the caller can use or not.

    '   This presumes of course that the subchart object first calls its parent's
    '   (Picture Object) preparedraw which Informs the picture objects that it
    '   is about to draw itself and that anybody else desiring to do so, should
    '   take place (BUFFERDRAWING)

    ' OT250 Added nStartRec and nEndRec and changed the draw routine accordingly
    Sub Draw(ByVal Ori_X As Single, _
             ByVal Ori_Y As Single, _
             ByVal Width As Single, _
             ByVal Height As Single, _
             ByVal nStartRec As Integer, _
             ByVal nEndRec As Integer)

    ' MouseDown
    ' Purpose:
    '   Called by the picture that own OTGraphObjects when a mousedown
    '   occurs in the picture client region. The complied information
    '   is then forwarded to other OTGraphObjects which desire to test
    '   the information. For OTGraphObjects to trap this information they
    '   must register themselves with the owning objects.  Hooking mechanism
    '   is supported in picture object to store the registration and to perform
    '   notification broadcast.

    '   Reliance, therefore, of the object upon the picture to report activity
    '   in the graph space is required.  This technique in no way replaces the
    '   graph object own activities which are to report activity within its
    '   logical client space through overrides of virtual functions declared
    '   in the Graph classes.

    '       Fist = OTGraph_MouseDown

    '   When the classes are merged, precedence will be given to the base classes
    '   MouseDown by declaring the virtual function OTGraph_MouseDown and
    '   the non virtual function OTGraph.Mousedown. Controlling merger from
    '   the base class level or always calling the base action before any object
    '   specific actions are encapsulated in the non virtual caller function to
    '   avoid the possible fatal mistake of omitting to call the base class
    '   behavior. Therefore when merging the classes, default handling needs
    '   to be expressed as MouseDown() but merger of derived classes must
    '   be done with OTGraph_MouseDown. The reason being that these new classes
    '   will in turn invoke their base class OTGraph_MouseDown before anything
    '   else. By assigning MouseDown for the default functionally, it is assured
    '   that all derived classes will first call MouseDown(). This design
    '   forces the programer of any derived class, to implement the OTGraph_MouseDown

    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean

    ' MouseMove
    ' Purpose:
    '   Identical to the method above. Except that it serves for the
    '   MouseMove.

    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean

    ' MouseUp
    ' Purpose:
    '   Identical to the method above. Except that it serves for the
    '   MouseUp.

    Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean

    ' MouseScroll
    ' Purpose:
    '   Similar to the method above except that we pass bScrollUp
    '   In place of (nButton) which is not used.

    Function MouseScroll(ByVal bScrollUp As Boolean, ByVal nKey As Short, ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single) As Boolean

    ''' <summary>
    ''' Takes the same point and frame arguments as MouseDown, but no button or shift state.
    ''' </summary>
    Function DblClick(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean

    ''' <summary>
    ''' nKeyCode is a Short, so a Windows Forms Keys value with modifier bits does not fit:
    ''' Keys.Shift alone is 65,536, above the Short maximum of 32,767. Pass only the key-code part
    ''' here and send the modifier state through nShift.
    ''' </summary>
    Function KeyDown(ByVal nKeyCode As Short, ByVal nShift As enuKeyMasks) As Boolean

    Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal Ori_X As Single, ByVal Ori_Y As Single, ByVal Width As Single, ByVal Height As Single) As Boolean

    ''' <summary>
    ''' oParent is typed Object. With Option Strict On, an implementation must cast it to a known
    ''' type before calling anything on it.
    ''' </summary>
    Function DoSettings(ByVal oParent As Object) As Boolean

    Sub Refresh()

    ' IsOutDated
    ' Purpose:
    '   This function was added to support lazy updating of OptimizerSignature
    '   Once the base class containes the correct logic here for all derived classes
    '   we will no longer need a custom routine in the OTMainWindow object.
    '   The idea being that all period compress etc. changes will percolate through
    '   by use of the Dirty method of the DP object. The added tricky is with respect
    '   to the upper and lower limits on scrollbar.  Therefore we will compare only
    '   the mins and max in terms of dates. That is IsOutDetaed will return TRUE
    '   if any of the date range limit have changed. In which case a lazy refresh will
    '   be needed. In place of assuming this complexe process for restriced application
    '   sepecific components, we should abstract upon all work via generic functions
    '   which work with data objects and not per entity.
    '   ---------------------------------------------------------*

    ' Returns:
    '   + TRUE   =  Itis outdated, needs lazy update
    '   + FALSE  =  no updating is needed
    Function IsOutdated(ByVal oDP As IOTDP, _
                        ByVal dMinX As Date, _
                        ByVal dMaxX As Date, _
                        ByVal fX1 As Single, _
                        ByVal fY1 As Single, _
                        ByVal fX2 As Single, _
                        ByVal fYy As Single) As Boolean


    ' Get/SetProperties Methods
    '---------------------------------
    '
    ' Purpose:
    '   Let/Set properties. This would includes the thickness, color and other
    '   non-default object behavior. By convention each entity is made unique through
    '   the ID, therefore these property change requests provide as input an ID.
    '   It is up to a given object to insure that the default ID has a null ID
    '   therefore upon receiving such call, when the functionality calls a base class
    '   would have allready invoked the code needed to process these requests.
    '   Therefore by the time that the request reaches a derived class, it can be anywhere
    '   in the class, it always assume that something is being asked of the object
    '   which it does not yet do.
    '
    '   When dealing with an ID controled objects such as a
    '   OTGraph class, the ID is control by a static array or collectionwille
    '   in most other cases such as the OTCforlumn class the id is fix by the
    '   type of ID being passed which fully controls the objects state and the
    '   actions it will take.
    '
    '   From this perspective GetProperties, require two arguments. A string
    '   which specifies the property and a short for its selector. The actual
    '   value may vary in meaning based on the application of the method so that
    '   it could represents an external index or the internally given value
    '   such as dimension or something else that may have a pre-defined enumeration
    '   to which it must adhere.
    '
    '   Therefore the current properties values are returned by GetProperty and the
    '   change are requested through SetProperty(). Again when an object receives
    '   a set property stimulus it must do all of the work within its own class
    '   and assume that it is the SetProperty that it will do the work.  The event
    '   of overriding it merely implies that it will call its base class function
    '   which will investigate the property id for a match.  In this case a match is
    '   easy to obtain because of the default array structure for the used control ID
    '   are initialized and the default base class control interavention might be
    '   needed. Therefore any work (Condition) that is known to a base class such as
    '   the ID pointer establishment is done via this two functions which are provided
    '   through default processing so they can be overridden by derivative classes.
    '
    '   In order for the base class to retrieve from its derivative classes the properties
    '   they wish to handle specially, two cases arises. The caller wants to let something
    '   or something wants to get something.  The two technique implemented to support
    '   would call on the same function (GetProperties())
    '
    '   In order to support access, friend of classes must occur. It could be the base
    '   class which as a member that implements a GetProperty function, It access to the
    '   derived method under the condition that the derived class allows it friend access
    '   to its properties.
    '
    '   When the derived class (Or base) is called directly. By default it always calls its
    '   handling function which is declared in its base level.
    '
    '   When the call is made, the receiver can be as in the base case of use of the pointer
    '   to itself (Because it contains the derived class through Ink) or a derived class.
    '   The derived class in turn will perform the operations inserted as virtual override
    '   of the default property handling function. Once completed it will instruct the base
    '   class function to perform its action.
    '
    '    The main design point is the fact that Get/SetChartProperty treats all class the
    '    same but performs a different action depending on the class specific type.
    '
    '   The structure of the base class functions are:
    '
    '   []   Bool     CForColumn::SetChartProperty(BYVal ID as long, value as double)
    '   []       Bool     CForColumn::Set_ChartProperty(basePtr Pos as double, value as double)
    '   []    Bool     COTGraph::SetChartProperty(ID as long, value as double)
    '   []       Bool     COTGraph::Set_ChartProperty(pbasePtr Pos as double, value as double)
    '        returns COTGraph::Set_ChartProperty(Pos,Value
    '   []   Bool     COTMovingAverage::SetChartProperty(ID as long, value as double)
    '   []       Bool     COTMovingAverage::Set_ChartProperty(pbasePtr Pos as double, value as double)
    '        returns COTGraph::Set_ChartProperty(Pos,Value
    '   []   Bool     ForceInterpretValue::SetChartProperty(ID as long, value as Long)
    '   []       Bool     ForceInterpretValue::Set_ChartProperty(pbasePtr Pos as double, value as double)
    '        returns COTGraph::Set_ChartProperty(Pos,Value
    '   []   Bool     ForceInterpretValue::SetChartProperty(ID as long, value as Long)
    '   []       Bool     ForceInterpretValue::Set_ChartProperty(pbasePtr Pos as double, value as double)
    '        returns COTGraph::Set_ChartProperty(Pos,Value)
    '
    '   Interogation should not be allowed direct access, Instead it should use a GetProperty
    '   function and pass the ID. The GetProperty function will find the derived object returns
    '   the value.
    '
    Function GetProperties(ByVal nPropId As Short) As Object
    ''' <summary>
    ''' oValue is typed Object. A value type is boxed on the way in, and a wrong type shows up only
    ''' when the implementation casts it, at run time rather than compile time.
    ''' </summary>
    Sub SetProperties(ByVal nPropId As Short, ByVal oValue As Object)

    ' Type Property
    '-------------------------------
    '
    ' Returns why kind of object it is (important for derived params)
    ReadOnly Property [Type]() As enuGraphType

    ' Scale Property
    '-------------------------------
    ' The user can optionally set/get the scale to apply to this graph.
    ' It is applied by first calling the appropriate SC.SetScaling() to
    ' set the proper scaling, prior to DRAWING this graph (i.e. myGraph.Draw())
    Property GraphScale() As Integer

    ' Dirty Property
    '-------------------------------
    ' Used to know if some action has modified the current graph
    ReadOnly Property Dirty() As Boolean

    ' Selected Property
    '-------------------------------------------
    ' Identical to Dirty property except it
    ' depends on fm_Selected flag
    Property Selected() As Boolean
    ''' <summary>
    ''' Unlike PictureObject, DataObject has a setter, so the DP a graph reads from can be replaced
    ''' after Initialize.
    ''' </summary>
    Property DataObject() As IOTDP
    ''' <summary>
    ''' There is no setter, and Initialize is the only member here that takes an IOTPicture. Through
    ''' this interface, the canvas can be supplied only by Initialize.
    ''' </summary>
    ReadOnly Property PictureObject() As IOTPicture

    ' could be renamed...
    Function GetSettings() As Object

    ''' <summary>
    ''' Like SetProperties, this takes an Object, so a type mismatch surfaces only when the
    ''' implementation casts the value at run time.
    ''' </summary>
    Sub SetSettings(ByVal oValue As Object)

    ReadOnly Property IsEmpty() As Boolean

    ' Get/Set Tag
    '--------------------------------------------------------
    ' Returns/Sets a serializable data via the tag value

    ' Might have to be changed to a string property for easier
    ' custom tag management
    Function GetTag() As Object
    ''' <summary>
    ''' A value type passed here is boxed into a copy, so later changes to the caller's variable are
    ''' not seen by the graph. Set the tag again after changing the value.
    ''' </summary>
    Sub SetTag(ByVal oValue As Object)

    ' Returns type name
    ReadOnly Property Name() As String

    ' Move method
    '------------------------------
    ' Purpose:
    '   Change object size
    Sub Move(ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)

End Interface
