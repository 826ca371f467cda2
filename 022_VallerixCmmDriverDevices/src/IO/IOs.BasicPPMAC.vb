' Builds the complete in-memory map of a machine's connectors for one controller: each plug holds
' numbered pins, and each pin holds a single input or output item that names the controller
' variables it reads or writes. The shared factory fills a new IOs object's plug collection one
' plug at a time. For every pin it creates the Pin, attaches a freshly built item bound to the
' passed controller, records the plug name and pin number on the item, derives keys through
' Pin.GetKey and ItemBase.GetKey, and adds the pin under its number. The application type decides
' whether extra aliases, software invert variables and a fifth measuring-system plug are included.
Imports System.Xml.Serialization

Namespace IO

    Partial Public Class IOs
        Implements Vallerix.Cmm.Driver.Devices.IO.IIOs

        ''' <summary>
        ''' Returns a fully populated IOs whose PlugCollection is keyed by plug name and whose
        ''' plugs' PinsCollection objects are keyed by pin number. The controller argument is handed
        ''' to every Input and Output constructor, so all items built here are tied to that one
        ''' controller instance. swapp is compared only against AppTypes.MasterOP; any other value
        ''' produces the plain layout without the MasterOP extras. The method has no side effects
        ''' outside the object it returns, so calling it twice yields two independent trees.
        ''' </summary>
        Public Shared Function CreateIOsBasicPPMAC( _
            ByVal swver As Double, _
            ByVal swapp As Vallerix.Services.AppTypes, _
            ByVal controller As Vallerix.BrileLin.Driver.Controller _
            ) As IOs

            ' The result starts from a bare IOs and gets a brand new Plugs collection, so nothing
            ' from another IOs instance can leak into this one.
            Dim result As New IOs
            result.PlugCollection = New Plugs
            ' These three variables are reusable cursors: each is pointed at a New object before
            ' being filled, so reassigning them never alters a plug, pin or item already added to
            ' a collection.
            Dim curItem As Vallerix.Cmm.Driver.Devices.IO.IItem
            Dim curPin As Vallerix.Cmm.Driver.Devices.IO.Pin
            Dim curPlug As Vallerix.Cmm.Driver.Devices.IO.Plug

            ' First connector. Each plug follows the same order: create, set Name and Key, give it
            ' its own empty Pins collection, fill pins, then add it to the result under its Name.
            curPlug = New Plug
            curPlug.Name = "Optional X51"
            ' The plug Key is the short prefix fed into every pin and item key below, so changing
            ' it changes all derived keys of this plug, while the Name is what the result
            ' collection and each item's Plug field use.
            curPlug.Key = "X51"
            ' Every plug needs its own Pins instance; sharing one would merge the pins of
            ' different connectors into one collection.
            curPlug.PinsCollection = New Pins
            ''pin in plug'''
            curPin = New Pin
            ' Number must be set before GetKey is called on the next line, because the pin key is
            ' derived from the plug key and this number.
            curPin.Number = 1
            ' The pin key combines plug key "X51" with pin number 1; GetKey decides the exact
            ' format.
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' Name is set before the item key is derived, because ItemBase.GetKey uses the plug
            ' key, pin number and this name together.
            curItem.Name = "Fault Input 1"
            curItem.Type = "Input, 24VDC"
            ' The four fault inputs follow one numbering scheme: input n reads M3n23 and is
            ' inverted through P3n20, so input 1 uses M3123 and P3120 and input 4 uses M3423 and
            ' P3420.
            curItem.ValueHwVariable = "M3123"
            curItem.InvertSwVariable = "P3120"
            ' The item keeps its own copy of the pin number and the plug name, so it can report
            ' its location without a reference back to the Pin or Plug objects.
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            ' Derived last, after Name, Pin and plug key are final; changing any of them
            ' afterwards would leave this key stale.
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            ' The pin owns exactly one item; the link is made before the pin is added, so the pin
            ' is complete when it enters the collection.
            curPin.Item = curItem
            ' Pins are stored under their number, so within one plug each number must appear once;
            ' the four fault inputs use 1 to 4.
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            ' A new Pin object per entry is required, since the previous one is already stored in
            ' the collection and would otherwise be overwritten in place.
            curPin.Number = 2
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Fault Input 2"
            curItem.Type = "Input, 24VDC"
            ' Same scheme as Fault Input 1 with the digit 2: M3223 for the value and P3220 for the
            ' software invert.
            curItem.ValueHwVariable = "M3223"
            curItem.InvertSwVariable = "P3220"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 3
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Fault Input 3"
            curItem.Type = "Input, 24VDC"
            ' Fault Input 3 continues the scheme with M3323 and P3320.
            curItem.ValueHwVariable = "M3323"
            curItem.InvertSwVariable = "P3320"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 4
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Fault Input 4"
            curItem.Type = "Input, 24VDC"
            ' Fault Input 4 completes the scheme with M3423 and P3420.
            curItem.ValueHwVariable = "M3423"
            curItem.InvertSwVariable = "P3420"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''end
            result.PlugCollection.Add(curPlug.Name, curPlug)
            ' The X51 plug has just been stored under "Optional X51"; curPlug now moves on to the
            ' machine interface connector with key "M".
            curPlug = New Plug
            curPlug.Name = "Machine Interface"
            curPlug.Key = "M"
            curPlug.PinsCollection = New Pins
            ''pin in plug'''
            curPin = New Pin
            ' Pins here are added in the order the items are listed, not by pin number; lookups
            ' work by number, so the insertion order does not matter for access.
            curPin.Number = 4
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' The three reference flags use value variables P1241 to P1243 and software invert
            ' variables four higher, P1245 to P1247.
            curItem.Name = "Ref. Flag 1"
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "P1241"
            curItem.InvertSwVariable = "P1245"
            ' Flags 1 and 2 also get a hardware invert variable, M2948 and M2949; the pattern
            ' steps by one per flag.
            curItem.InvertHwVariable = "M2948"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 5
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Ref. Flag 2"
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "P1242"
            curItem.InvertSwVariable = "P1246"
            curItem.InvertHwVariable = "M2949"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 17
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' Flag 3 sets no InvertHwVariable, so that property keeps whatever value the Input
            ' constructor gives it.
            curItem.Name = "Ref. Flag 3"
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "P1243"
            curItem.InvertSwVariable = "P1247"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 12
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' The positive limits use P1221 to P1223 for values, P1225 to P1227 for software
            ' invert and M2940 to M2942 for hardware invert, one step per axis number.
            curItem.Name = "Limit+ 1"
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "P1221"
            curItem.InvertSwVariable = "P1225"
            curItem.InvertHwVariable = "M2940"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 13
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Limit+ 2"
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "P1222"
            curItem.InvertSwVariable = "P1226"
            curItem.InvertHwVariable = "M2941"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            ' Pin 25 carries Limit+ 3; the joystick plug also uses 25, which is fine because each
            ' plug has its own Pins collection.
            curPin.Number = 25
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Limit+ 3"
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "P1223"
            curItem.InvertSwVariable = "P1227"
            curItem.InvertHwVariable = "M2942"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 10
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' The negative limits mirror the positive ones ten higher: P1231 to P1233 for values,
            ' P1235 to P1237 for software invert, and M2944 onward for hardware invert.
            curItem.Name = "Limit- 1"
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "P1231"
            curItem.InvertSwVariable = "P1235"
            curItem.InvertHwVariable = "M2944"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 11
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Limit- 2"
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "P1232"
            curItem.InvertSwVariable = "P1236"
            curItem.InvertHwVariable = "M2945"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 23
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' Limit- 3 sets no InvertHwVariable, matching Ref. Flag 3 rather than the first two
            ' entries of its group.
            curItem.Name = "Limit- 3"
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "P1233"
            curItem.InvertSwVariable = "P1237"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 6
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            ' First output on this plug; it is built with Output instead of Input but is filled
            ' through the same IItem properties.
            curItem.Name = "Air valve"
            ' Only in the MasterOP application does the valve get a display alias and a software
            ' invert variable; in other applications both stay at their defaults.
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.NameAlias = "Air valve Main"
                curItem.InvertSwVariable = "P2996"
            End If
            curItem.Type = "PNP Output, 24VDC/0.5A"
            curItem.ValueHwVariable = "M967"
            curItem.InvertHwVariable = "M2973"
            ' Outputs and voltage-free contacts on this plug set ValueHwLowLevel to 1, while the
            ' PNP inputs above leave it unset; how the level is applied belongs to the item
            ' classes.
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 22
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            ' The two brakes are built alike: values M962 and M963, software invert P392 and P393,
            ' hardware invert M2974 and M2975.
            curItem.Name = "Brake 1"
            curItem.Type = "PNP Output, 24VDC/0.5A"
            curItem.ValueHwVariable = "M962"
            curItem.InvertSwVariable = "P392"
            curItem.InvertHwVariable = "M2974"
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 16
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' Under MasterOP this input gets an alias; the item key still uses Name, so the alias
            ' changes only what is shown, not how the item is looked up.
            curItem.Name = "Air sensor"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.NameAlias = "Emerg LIM Z2 + Air sensor Main"
            End If
            curItem.Type = "Voltage-free contact"
            curItem.ValueHwVariable = "M976"
            ' Set explicitly to Nothing so this item carries no software invert variable
            ' regardless of what the constructor assigns.
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 20
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            curItem.Name = "Brake 2"
            curItem.Type = "PNP Output, 24VDC/0.5A"
            curItem.ValueHwVariable = "M963"
            curItem.InvertSwVariable = "P393"
            curItem.InvertHwVariable = "M2975"
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 14
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' The two external emergency contacts read M1040 and M1048 and, like the air sensor,
            ' have neither a software nor a hardware invert variable.
            curItem.Name = "Emerg Ext 1"
            curItem.Type = "Voltage-free contact"
            curItem.ValueHwVariable = "M1040"
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 21
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' Last pin of the machine interface; after it the plug holds fifteen pins, numbered 4,
            ' 5, 6, 10 to 14, 16, 17 and 20 to 25.
            curItem.Name = "Emerg Ext 2"
            curItem.Type = "Voltage-free contact"
            curItem.ValueHwVariable = "M1048"
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''end
            result.PlugCollection.Add(curPlug.Name, curPlug)
            curPlug = New Plug
            ' The joystick plug mixes one input, one output and the emergency chain inputs, with
            ' no MasterOP-specific settings.
            curPlug.Name = "Joystick"
            curPlug.Key = "J"
            curPlug.PinsCollection = New Pins
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 25
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' This input sets neither ValueHwLowLevel nor any invert variable besides the explicit
            ' Nothing, so only its value variable M977 is configured.
            curItem.Name = "Slow/fast"
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M977"
            curItem.InvertSwVariable = Nothing
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 18
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            ' Joystick output on pin 18, value variable M964, with the same low-level setting of 1
            ' as the machine-interface outputs.
            curItem.Name = "Terminal out 1"
            curItem.Type = "PNP Output, 24VDC"
            curItem.ValueHwVariable = "M964"
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 24
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' NameAlias is set here for every application type, unlike the MasterOP-only aliases
            ' elsewhere; the key is still built from Name "Emerg in 1".
            curItem.Name = "Emerg in 1"
            curItem.NameAlias = "Emerg Joy 1"
            curItem.Type = "Voltage-free contact"
            curItem.ValueHwVariable = "M978"
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 12
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' Second joystick emergency input on pin 12, reading M813, configured the same way as
            ' the first.
            curItem.Name = "Emerg in 2"
            curItem.NameAlias = "Emerg Joy 2"
            curItem.Type = "Voltage-free contact"
            curItem.ValueHwVariable = "M813"
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            ' No Number is assigned to this pin, so both its key and its entry in PinsCollection
            ' use the Pin class's default number.
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Emerg power"
            curItem.Type = "Voltage-free contact"
            curItem.ValueHwVariable = "M1041"
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            ' The item's pin is set to the literal 0 instead of curPin.Number, while its key on
            ' the next lines still uses curPin.Number.
            curItem.Pin = 0
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''end
            result.PlugCollection.Add(curPlug.Name, curPlug)
            curPlug = New Plug
            ' The EXE 1, EXE 2 and EXE 3 plugs share one layout: pins 10, 11 and 3 carry limit and
            ' fail inputs, and pins 6, 5 and 4 carry the A, B and reference-mark signals.
            curPlug.Name = "EXE 1"
            curPlug.Key = "E1"
            curPlug.PinsCollection = New Pins
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 10
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' Readhead limits on the EXE plugs use P125n for the value, P125n plus four for
            ' software invert and M2955 plus n for hardware invert; for n = 1 that gives P1251,
            ' P1255 and M2956.
            curItem.Name = "Readhead Limit 1"
            curItem.Type = "NPN Input, TTL Level"
            curItem.ValueHwVariable = "P1251"
            curItem.InvertSwVariable = "P1255"
            curItem.InvertHwVariable = "M2956"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 11
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' The second limit input uses P126n, P126n plus four and M2959 plus n; for n = 1 that
            ' gives P1261, P1265 and M2960.
            curItem.Name = "Readhead LimitP 1"
            curItem.Type = "NPN Input, TTL Level"
            curItem.ValueHwVariable = "P1261"
            curItem.InvertSwVariable = "P1265"
            curItem.InvertHwVariable = "M2960"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 3
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' The fail input has a hardware invert variable but, set explicitly, no software
            ' invert variable.
            curItem.Name = "EXE Fail 1"
            curItem.Type = "NPN Input, TTL Level"
            curItem.ValueHwVariable = "M821"
            curItem.InvertSwVariable = Nothing
            curItem.InvertHwVariable = "M2952"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 6
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' The three RS422 signals of EXE n read M3n17, M3n18 and M3n19 and have no invert
            ' variables; for EXE 1 that is M3117, M3118 and M3119.
            curItem.Name = "Input A 1"
            curItem.Type = "RS422, TTL"
            curItem.ValueHwVariable = "M3117"
            curItem.InvertSwVariable = Nothing
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 5
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Input B 1"
            curItem.Type = "RS422, TTL"
            curItem.ValueHwVariable = "M3118"
            curItem.InvertSwVariable = Nothing
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 4
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Ref. Mark 1"
            curItem.Type = "RS422, TTL"
            curItem.ValueHwVariable = "M3119"
            curItem.InvertSwVariable = Nothing
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''end
            result.PlugCollection.Add(curPlug.Name, curPlug)
            curPlug = New Plug
            ' Same layout as EXE 1 with every variable shifted to the second set, for example
            ' P1252, P1256 and M2957 for the readhead limit.
            curPlug.Name = "EXE 2"
            curPlug.Key = "E2"
            curPlug.PinsCollection = New Pins
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 10
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Readhead Limit 2"
            curItem.Type = "NPN Input, TTL Level"
            curItem.ValueHwVariable = "P1252"
            curItem.InvertSwVariable = "P1256"
            curItem.InvertHwVariable = "M2957"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 11
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Readhead LimitP 2"
            curItem.Type = "NPN Input, TTL Level"
            curItem.ValueHwVariable = "P1262"
            curItem.InvertSwVariable = "P1266"
            curItem.InvertHwVariable = "M2961"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 3
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "EXE Fail 2"
            curItem.Type = "NPN Input, TTL Level"
            curItem.ValueHwVariable = "M822"
            curItem.InvertSwVariable = Nothing
            curItem.InvertHwVariable = "M2953"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 6
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' EXE 2's signal inputs follow the M3n17 scheme with n = 2: M3217, M3218 and M3219.
            curItem.Name = "Input A 2"
            curItem.Type = "RS422, TTL"
            curItem.ValueHwVariable = "M3217"
            curItem.InvertSwVariable = Nothing
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 5
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Input B 2"
            curItem.Type = "RS422, TTL"
            curItem.ValueHwVariable = "M3218"
            curItem.InvertSwVariable = Nothing
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 4
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Ref. Mark 2"
            curItem.Type = "RS422, TTL"
            curItem.ValueHwVariable = "M3219"
            curItem.InvertSwVariable = Nothing
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''end
            result.PlugCollection.Add(curPlug.Name, curPlug)
            curPlug = New Plug
            ' Third copy of the EXE layout; the limits use P1253 and P1263, and the RS422 signals
            ' use M3317 to M3319.
            curPlug.Name = "EXE 3"
            curPlug.Key = "E3"
            curPlug.PinsCollection = New Pins
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 10
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Readhead Limit 3"
            curItem.Type = "NPN Input, TTL Level"
            curItem.ValueHwVariable = "P1253"
            curItem.InvertSwVariable = "P1257"
            curItem.InvertHwVariable = "M2958"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 11
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Readhead LimitP 3"
            curItem.Type = "NPN Input, TTL Level"
            curItem.ValueHwVariable = "P1263"
            curItem.InvertSwVariable = "P1267"
            curItem.InvertHwVariable = "M2962"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 3
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "EXE Fail 3"
            curItem.Type = "NPN Input, TTL Level"
            curItem.ValueHwVariable = "M823"
            curItem.InvertSwVariable = Nothing
            curItem.InvertHwVariable = "M2954"
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 6
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Input A 3"
            curItem.Type = "RS422, TTL"
            curItem.ValueHwVariable = "M3317"
            curItem.InvertSwVariable = Nothing
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 5
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Input B 3"
            curItem.Type = "RS422, TTL"
            curItem.ValueHwVariable = "M3318"
            curItem.InvertSwVariable = Nothing
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 4
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "Ref. Mark 3"
            curItem.Type = "RS422, TTL"
            curItem.ValueHwVariable = "M3319"
            curItem.InvertSwVariable = Nothing
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''end
            result.PlugCollection.Add(curPlug.Name, curPlug)
            ' The EXE 5 plug exists only for MasterOP; for other application types the result has
            ' no "EXE 5" entry, so code that looks it up by name must allow for its absence.
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curPlug = New Plug
                curPlug.Name = "EXE 5"
                curPlug.Key = "E5"
                curPlug.PinsCollection = New Pins
                ''pin in plug'''
                curPin = New Pin
                curPin.Number = 10
                curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
                ''item in pin'''
                curItem = New Input(controller)
                curItem.Name = "Readhead Limit 5"
                curItem.Type = "NPN Input, TTL Level"
                ' EXE 5 uses P2015 to P2018 for its limit values and software inverts and sets no
                ' hardware invert variables, so it does not follow the P12xx numbering of EXE 1 to
                ' 3.
                curItem.ValueHwVariable = "P2015"
                curItem.InvertSwVariable = "P2016"
                curItem.Pin = curPin.Number
                curItem.Plug = curPlug.Name
                curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
                curPin.Item = curItem
                curPlug.PinsCollection.Add(curPin.Number, curPin)
                ''pin in plug'''
                curPin = New Pin
                curPin.Number = 11
                curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
                ''item in pin'''
                curItem = New Input(controller)
                curItem.Name = "Readhead LimitP 5"
                curItem.Type = "NPN Input, TTL Level"
                curItem.ValueHwVariable = "P2017"
                curItem.InvertSwVariable = "P2018"
                curItem.Pin = curPin.Number
                curItem.Plug = curPlug.Name
                curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
                curPin.Item = curItem
                curPlug.PinsCollection.Add(curPin.Number, curPin)
                ''pin in plug'''
                curPin = New Pin
                curPin.Number = 3
                curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
                ''item in pin'''
                curItem = New Input(controller)
                curItem.Name = "EXE Fail 5"
                curItem.Type = "NPN Input, TTL Level"
                ' The fail input reads M826 and, unlike EXE 1 to 3, has no InvertHwVariable.
                curItem.ValueHwVariable = "M826"
                curItem.InvertSwVariable = Nothing
                curItem.Pin = curPin.Number
                curItem.Plug = curPlug.Name
                curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
                curPin.Item = curItem
                curPlug.PinsCollection.Add(curPin.Number, curPin)
                ''pin in plug'''
                curPin = New Pin
                curPin.Number = 6
                curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
                ''item in pin'''
                curItem = New Input(controller)
                curItem.Name = "Input A 5"
                curItem.Type = "RS422, TTL"
                ' The signal inputs of EXE 5 read M3617, M3618 and M3619.
                curItem.ValueHwVariable = "M3617"
                curItem.InvertSwVariable = Nothing
                curItem.Pin = curPin.Number
                curItem.Plug = curPlug.Name
                curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
                curPin.Item = curItem
                curPlug.PinsCollection.Add(curPin.Number, curPin)
                ''pin in plug'''
                curPin = New Pin
                curPin.Number = 5
                curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
                ''item in pin'''
                curItem = New Input(controller)
                curItem.Name = "Input B 5"
                curItem.Type = "RS422, TTL"
                curItem.ValueHwVariable = "M3618"
                curItem.InvertSwVariable = Nothing
                curItem.Pin = curPin.Number
                curItem.Plug = curPlug.Name
                curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
                curPin.Item = curItem
                curPlug.PinsCollection.Add(curPin.Number, curPin)
                ''pin in plug'''
                curPin = New Pin
                curPin.Number = 4
                curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
                ''item in pin'''
                curItem = New Input(controller)
                curItem.Name = "Ref. Mark 5"
                curItem.Type = "RS422, TTL"
                curItem.ValueHwVariable = "M3619"
                curItem.InvertSwVariable = Nothing
                curItem.Pin = curPin.Number
                curItem.Plug = curPlug.Name
                curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
                curPin.Item = curItem
                curPlug.PinsCollection.Add(curPin.Number, curPin)
                ''end
                result.PlugCollection.Add(curPlug.Name, curPlug)
            End If
            curPlug = New Plug
            ' An eight-input, eight-output block keyed "8IO". Inputs sit on pins 1, 2, 4, 5, 7, 8,
            ' 10 and 11 and outputs on pins 14 to 18, 20, 21 and 23.
            curPlug.Name = "8 IN / 8 OUT"
            curPlug.Key = "8IO"
            curPlug.PinsCollection = New Pins
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 1
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "In 1"
            ' Under MasterOP each channel of this block gets a functional alias and a software
            ' invert variable from P2980 upward; otherwise the channel keeps only its generic name
            ' such as "In 1".
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.NameAlias = "Door(1) closed"
                curItem.InvertSwVariable = "P2980"
            End If
            curItem.Type = "PNP Input, 24VDC"
            ' The input values run M138 to M145 and their hardware inverts M3000 to M3007, so
            ' input k uses M137 plus k and M2999 plus k.
            curItem.ValueHwVariable = "M138"
            curItem.InvertHwVariable = "M3000"
            ' The whole 8IO block sets ValueHwLowLevel to 0, unlike the outputs and contacts on
            ' the machine and joystick plugs, which use 1.
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 2
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "In 2"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.NameAlias = "Door(1) open"
                curItem.InvertSwVariable = "P2981"
            End If
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M139"
            curItem.InvertHwVariable = "M3001"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 4
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "In 3"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.NameAlias = "Door(2) closed"
                curItem.InvertSwVariable = "P2982"
            End If
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M140"
            curItem.InvertHwVariable = "M3002"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 5
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "In 4"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.NameAlias = "Door(2) open"
                curItem.InvertSwVariable = "P2983"
            End If
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M141"
            curItem.InvertHwVariable = "M3003"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            ' Pin numbers skip 3, 6 and 9, so numbers cannot be computed from the channel index;
            ' they are listed explicitly per channel.
            curPin.Number = 7
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "In 5"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.NameAlias = "Key switch"
                curItem.InvertSwVariable = "P2984"
            End If
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M142"
            curItem.InvertHwVariable = "M3004"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 8
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "In 6"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.NameAlias = "Air sensor Clamp"
                curItem.InvertSwVariable = "P2985"
            End If
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M143"
            curItem.InvertHwVariable = "M3005"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 10
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "In 7"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.NameAlias = "Doors error"
                curItem.InvertSwVariable = "P2986"
            End If
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M144"
            curItem.InvertHwVariable = "M3006"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 11
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            curItem.Name = "In 8"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.NameAlias = "Radiation"
                curItem.InvertSwVariable = "P2987"
            End If
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M145"
            curItem.InvertHwVariable = "M3007"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 14
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            ' The outputs use values M130 to M137, hardware inverts M3008 to M3015 and, under
            ' MasterOP, software inverts P2988 to P2995, so output k uses M129 plus k, M3007 plus
            ' k and P2987 plus k.
            curItem.Name = "Out 1"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.NameAlias = "Door(1) cmd"
                curItem.InvertSwVariable = "P2988"
            End If
            ' Type is a free-text description stored on the item; nothing in this method reads it
            ' back.
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M130"
            curItem.InvertHwVariable = "M3008"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 15
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            curItem.Name = "Out 2"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.NameAlias = "Door(2) cmd"
                curItem.InvertSwVariable = "P2989"
            End If
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M131"
            curItem.InvertHwVariable = "M3009"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 16
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            curItem.Name = "Out 3"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.NameAlias = "FW running"
                curItem.InvertSwVariable = "P2990"
            End If
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M132"
            curItem.InvertHwVariable = "M3010"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 17
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            curItem.Name = "Out 4"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.NameAlias = "Cabin light"
                curItem.InvertSwVariable = "P2991"
            End If
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M133"
            curItem.InvertHwVariable = "M3011"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 18
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            ' Outputs 5 to 8 receive a MasterOP software invert variable but no alias, so they
            ' keep the names "Out 5" to "Out 8" in every application type.
            curItem.Name = "Out 5"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.InvertSwVariable = "P2992"
            End If
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M134"
            curItem.InvertHwVariable = "M3012"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 20
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            curItem.Name = "Out 6"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.InvertSwVariable = "P2993"
            End If
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M135"
            curItem.InvertHwVariable = "M3013"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 21
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            curItem.Name = "Out 7"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.InvertSwVariable = "P2994"
            End If
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M136"
            curItem.InvertHwVariable = "M3014"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            ' Last channel of the block: pin 23, value M137, hardware invert M3015 and, under
            ' MasterOP, software invert P2995.
            curPin.Number = 23
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            curItem.Name = "Out 8"
            If swapp = Vallerix.Services.AppTypes.MasterOP Then
                curItem.InvertSwVariable = "P2995"
            End If
            curItem.Type = "PNP Input, 24VDC"
            curItem.ValueHwVariable = "M137"
            curItem.InvertHwVariable = "M3015"
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''end
            result.PlugCollection.Add(curPlug.Name, curPlug)
            curPlug = New Plug
            ' The PICS plug groups status outputs and one input that, unlike all the earlier
            ' items, carry a ValueSwVariable next to their ValueHwVariable.
            curPlug.Name = "PICS"
            ' The plug key passed to every GetKey call for this plug is the empty string, unlike
            ' the short prefixes of the other plugs.
            curPlug.Key = ""
            curPlug.PinsCollection = New Pins
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 1
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            curItem.Name = "EMERG"
            ' Type is set to Nothing for every PICS item, so no description text exists for them.
            curItem.Type = Nothing
            curItem.ValueHwVariable = "M988"
            ' The software value variables mostly run eight above the hardware ones: M988 pairs
            ' with M996, M984 with M992, M987 with M995 and M986 with M994.
            curItem.ValueSwVariable = "M996"
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 2
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            curItem.Name = "PPOFF"
            curItem.Type = Nothing
            curItem.ValueHwVariable = "M984"
            curItem.ValueSwVariable = "M992"
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 4
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            curItem.Name = "ERROR"
            curItem.Type = Nothing
            curItem.ValueHwVariable = "M987"
            curItem.ValueSwVariable = "M995"
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 6
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            curItem.Name = "HALT"
            curItem.Type = Nothing
            curItem.ValueHwVariable = "M986"
            curItem.ValueSwVariable = "M994"
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 7
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            curItem.Name = "PDAMP"
            curItem.Type = Nothing
            curItem.ValueHwVariable = "M985"
            ' PDAMP pairs its hardware variable M985 with M915, outside the eight-step pattern of
            ' the items before it.
            curItem.ValueSwVariable = "M915"
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 8
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            curItem.Name = "LED OFF"
            curItem.Type = Nothing
            curItem.ValueHwVariable = "M991"
            ' LED OFF uses a P variable, P297, as its software value, while the other PICS items
            ' use M variables.
            curItem.ValueSwVariable = "P297"
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 9
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Output(controller)
            curItem.Name = "READ"
            curItem.Type = Nothing
            curItem.ValueHwVariable = "M997"
            ' READ has only a hardware value variable; both software variables are set explicitly
            ' to Nothing.
            curItem.ValueSwVariable = Nothing
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''pin in plug'''
            curPin = New Pin
            curPin.Number = 5
            curPin.Key = Pin.GetKey(curPlug.Key, curPin.Number)
            ''item in pin'''
            curItem = New Input(controller)
            ' SYNC is the only input on this plug and the only PICS item with ValueHwLowLevel 0.
            curItem.Name = "SYNC"
            curItem.Type = Nothing
            curItem.ValueHwVariable = "M311"
            curItem.ValueSwVariable = Nothing
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 0
            curItem.Pin = curPin.Number
            curItem.Plug = curPlug.Name
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            curPin.Item = curItem
            ' Pin 5 comes after pin 9 in insertion order; since the collection is keyed by number,
            ' order does not affect lookup.
            curPlug.PinsCollection.Add(curPin.Number, curPin)
            ''end
            result.PlugCollection.Add(curPlug.Name, curPlug)
            ' An item built after the last plug is stored; curPlug still refers to the PICS plug
            ' and curPin to its SYNC pin.
            curItem = New Input(controller)
            curItem.Name = "BASE Relais"
            curItem.Type = "Internal signal"
            curItem.ValueHwVariable = "M1042"
            curItem.InvertSwVariable = Nothing
            curItem.ValueHwLowLevel = 1
            ' The pin field is the literal 0, while the key below is built from curPin.Number,
            ' which is 5 at this point.
            curItem.Pin = 0
            curItem.Plug = curPlug.Name
            ' Because the PICS plug key is empty, this key is derived from an empty plug part, pin
            ' number 5 and the name "BASE Relais".
            curItem.Key = ItemBase.GetKey(curPlug.Key, curPin.Number, curItem.Name)
            ''end
            Return result
        End Function


    End Class

End Namespace
