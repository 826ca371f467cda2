Imports Vallerix.BrileLin.Driver
Imports Vallerix.BrileLin.Driver.Devices
Imports Vallerix.Cmm.Driver.Interface

#Disable Warning IDE1006 ' NamingStyle

Namespace IO
Partial Public Class IOs
    Implements IIOs
#Enable Warning IDE1006 ' NamingStyle

#Region "Creators"

    ''' <summary>
    ''' Builds the complete connector catalogue for one controller. The result depends on two
    ''' inputs. The software version (swver) decides whether the second emergency input on the
    ''' joystick plug exists. The application type (swapp) decides whether the EXE 5 plug exists and
    ''' whether many items get aliases and cleared invert variables. A new IOs is built on every
    ''' call, so two calls never share Plug, Pin or item objects. The controller is handed to every
    ''' Input and Output constructor and is not checked here.
    ''' </summary>
    Public Shared Function CreateIOsProCondor(ByVal swver As Double, ByVal swapp As Vallerix.Services.AppTypes, ByVal controller As Vallerix.BrileLin.Driver.Controller) As IOs
        ' The IOs built here stays local until the Return at the end, so a caller receives it only
        ' after every region has run. If a constructor or an Add call throws part way through, the
        ' exception leaves the method and the caller gets no partly filled catalogue. The object
        ' has no plugs yet, and its PlugCollection is assigned on the following lines.
        Dim result = New IOs
        ' newPlug is reused for every plug in the method. Each region has to pass its plug to
        ' result.PlugCollection.Add before the next New Plug. Once the variable is pointed at a
        ' new plug, the collection holds the only remaining reference to the finished one. For
        ' example, the X51 plug is added just before the general 24 V region reassigns newPlug.
        Dim newPlug As Plug
        ' newPin follows the same pattern for each pin. Every pin must be stored in the current
        ' plug's PinsCollection before the next New Pin replaces it. After the PICS region the
        ' variable is left pointing at the SYNC pin, and the three internal items built after PICS
        ' read that pin's Number.
        Dim newPin As Pin
        ' item is declared as the IItem interface so one variable can hold either an Input or an
        ' Output. As a result, the With item blocks can reach only members that IItem declares.
        ' Every property assigned below, including NameAlias and the ValueSwVariable set on the
        ' SYNC input, is therefore part of the interface. A member found only on Input or Output
        ' would need a cast.
        Dim item As IItem

        ' This must be set before any plug is added, because every region below calls Add on it.
        ' Plugs go in under their display Name, not their short Key, so no two plugs may share a
        ' Name.
        result.PlugCollection = New Plugs

#Region "X51"
        ' The X51 plug carries four channels of fault inputs. Each channel n uses its own block of
        ' controller variables: the value is read from M3n23 and the invert flag from P3n20. For
        ' example, channel 3 uses M3323 and P3320.
        newPlug = New Plug
        ' Inside this With, a leading dot reaches the plug. The nested With newPin and With item
        ' blocks take over the leading dot, so the code inside them has to write newPlug.Key and
        ' newPlug.Name in full. The Add calls further down put pins into the PinsCollection
        ' assigned on the Key line, so that assignment has to come before the first pin is added.
        With newPlug
            .Name = "Optional X51"
            ' The short Key is the prefix for every pin key and item key on this plug. Changing it
            ' changes all of those keys, and any stored or looked-up key built from the old prefix
            ' will stop matching.
            .Key = "X51" : .PinsCollection = New Pins
            ' Every pin, like every plug and item in this method, is a fresh object, so no Pin
            ' instance ends up in two plugs or at two positions. On this plug, channel n sits on
            ' pin n, which keeps Fault Input n, pin n and the M3n23/P3n20 pair in step.
            newPin = New Pin
            With newPin
                .Number = 1
                ' The pin key is built from the plug Key and the pin Number. Number must therefore
                ' be assigned on the line before, or the key is built from the default number.
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                ' The controller passed into the factory goes to every Input and Output
                ' constructor. As a result, all items of one catalogue share that one controller
                ' instance, and each call of the factory builds new items around whatever
                ' controller it is given.
                item = New Input(controller)
                ' Inside With item, a leading dot means the item. The .Pin and .Plug assignments
                ' below therefore set the item's own properties, holding a number and a display
                ' name. They do not refer to the Pin class or to the Plug object. The pin itself
                ' can only be reached through the explicit newPin variable.
                With item

                    .Name = "Fault Input 1"
                    ' Type is a descriptive string. Nothing in this method reads it back, so
                    ' changing it affects only code that later displays or interprets the item.
                    ' The X51 inputs use "Input, 24VDC" without the PNP or NPN qualifier carried
                    ' by the inputs on the general plug.
                    .Type = "Input, 24VDC"
                    ' These fault inputs set no ValueHwLowLevel, unlike most Emergency and
                    ' Joystick items. The level stays at whatever default Input gives it.
                    .ValueHwVariable = "M3123"
                    .InvertSwVariable = "P3120"
                    ' The pin number is copied into the item as a plain value. For every item
                    ' attached to a numbered pin in this method, item.Pin therefore matches the
                    ' Number of the pin that holds it. The item keeps no reference back to the Pin
                    ' object.
                    .Pin = newPin.Number
                    ' The item records the plug's display Name, "Optional X51", while its Key
                    ' below starts with the short "X51". Renaming the plug changes item.Plug but
                    ' leaves the item keys alone. Changing the plug Key does the reverse.
                    .Plug = newPlug.Name
                    ' Item keys combine the plug Key, the pin number and item.Name. Name must be
                    ' set before this line. NameAlias is not part of the key, so the aliases
                    ' assigned for the Main application never change an item's key.
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                ' The item is attached to its pin only after all of its properties, including Key,
                ' have been set, so the pin is never given an item without a key. The link runs
                ' one way: the pin refers to the item object, and the item knows its location only
                ' through the Pin and Plug values copied into it.
                newPin.Item = item
                ' Pins are stored under their physical pin Number. Each plug region uses a given
                ' number only once, apart from a few entries further down.
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Channel 2 sits on pin 2 and reads M3223 with invert flag P3220. This is the n = 2
            ' case of the X51 pattern.
            newPin = New Pin
            With newPin
                .Number = 2
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Fault Input 2"
                    .Type = "Input, 24VDC"
                    .ValueHwVariable = "M3223"
                    .InvertSwVariable = "P3220"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    ' For this item the key parts are "X51", 2 and "Fault Input 2". They differ
                    ' from the previous item's parts in both the pin number and the name.
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Channel 3 sits on pin 3 and uses M3323 and P3320, the worked example given for this
            ' plug.
            newPin = New Pin
            With newPin
                .Number = 3
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Fault Input 3"
                    .Type = "Input, 24VDC"
                    .ValueHwVariable = "M3323"
                    .InvertSwVariable = "P3320"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Channel 4 is the last one on this plug. X51 therefore ends with exactly four pins,
            ' numbered 1 to 4, each carrying one fault input.
            newPin = New Pin
            With newPin
                .Number = 4
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Fault Input 4"
                    .Type = "Input, 24VDC"
                    .ValueHwVariable = "M3423"
                    .InvertSwVariable = "P3420"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With
        End With
        ' The X51 plug is registered under its display Name "Optional X51". Code that looks plugs
        ' up in PlugCollection has to use that name, not "X51".
        result.PlugCollection.Add(newPlug.Name, newPlug)

#End Region

#Region "X General 24"
        ' On the general 24 V plug, each axis n (1 to 4) occupies four pins spaced three apart.
        ' Limit+ is on pin 3n-2, the reference flag on 3n-1, Limit- on 3n+11 and the output on
        ' 3n+12. For axis 1 that gives pins 1, 2, 14 and 15. For axis 4 it gives 10, 11, 23 and
        ' 24.
        newPlug = New Plug
        ' The general plug's display Name is "Optional" and its key prefix is "O". Plugs are
        ' stored by Name, so "Optional" and "Optional X51" are separate entries even though one
        ' name begins with the other.
        With newPlug
            .Name = "Optional"
            .Key = "O" : .PinsCollection = New Pins
            ' Pins are added grouped by signal kind (reference flags, then Limit+, then Limit-,
            ' then outputs), not in ascending pin order. Any code that lists this plug in pin
            ' order has to sort.
            newPin = New Pin
            ' Reference flag 1 lands on pin 2, the 3n-1 position for n = 1.
            With newPin
                .Number = 2
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Ref. Flag 1"
                    .Type = "PNP Input, 24VDC"
                    ' The X51 fault inputs read M markers. Every input on this plug instead takes
                    ' both its value and its invert flag from P parameters.
                    .ValueHwVariable = "P1241"
                    ' Reference flag n reads P124n and inverts through P124(n+4). For example,
                    ' flag 2 uses P1242 and P1246.
                    .InvertSwVariable = "P1245"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Flag 2 moves three pins up, to pin 5 (3·2-1).
            newPin = New Pin
            With newPin
                .Number = 5
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Ref. Flag 2"
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "P1242"
                    .InvertSwVariable = "P1246"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Flag 3 sits on pin 8 (3·3-1) and uses P1243 and P1247.
            newPin = New Pin
            With newPin
                .Number = 8
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Ref. Flag 3"
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "P1243"
                    .InvertSwVariable = "P1247"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Flag 4 sits on pin 11 (3·4-1) and uses P1244 and P1248. Across the whole plug, pins
            ' 3, 6, 9, 12, 13, 16, 19 and 22 carry no item.
            newPin = New Pin
            With newPin
                .Number = 11
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Ref. Flag 4"
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "P1244"
                    .InvertSwVariable = "P1248"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Limit+ n reads P122n and inverts through P122(n+4). Limit- below follows the same
            ' pattern in the P123x range, so Limit- 3 uses P1233 and P1237.
            newPin = New Pin
            ' Limit+ 1 sits on pin 1 (3·1-2). It reads P1221 and inverts through P1225, so its
            ' value and invert parameters are four apart, like those of the reference flags.
            With newPin
                .Number = 1
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Limit+ 1"
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "P1221"
                    .InvertSwVariable = "P1225"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Limit+ 2 sits on pin 4 and uses P1222 and P1226.
            newPin = New Pin
            With newPin
                .Number = 4
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Limit+ 2"
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "P1222"
                    .InvertSwVariable = "P1226"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Limit+ 3 sits on pin 7 and uses P1223 and P1227.
            newPin = New Pin
            With newPin
                .Number = 7
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Limit+ 3"
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "P1223"
                    .InvertSwVariable = "P1227"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Limit+ 4 sits on pin 10 and uses P1224 and P1228, which closes the P122x block.
            newPin = New Pin
            With newPin
                .Number = 10
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Limit+ 4"
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "P1224"
                    .InvertSwVariable = "P1228"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' The Limit- inputs begin at pin 14 (3·1+11). Each Limit- therefore sits directly
            ' before the output of the same axis: Limit- 1 on pin 14 and Output 1 on pin 15.
            newPin = New Pin
            With newPin
                .Number = 14
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Limit- 1"
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "P1231"
                    .InvertSwVariable = "P1235"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Limit- 2 sits on pin 17 and uses P1232 and P1236.
            newPin = New Pin
            With newPin
                .Number = 17
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Limit- 2"
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "P1232"
                    .InvertSwVariable = "P1236"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Limit- 3 sits on pin 20, one below Output 3 on pin 21.
            newPin = New Pin
            With newPin
                .Number = 20
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Limit- 3"
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "P1233"
                    .InvertSwVariable = "P1237"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Limit- 4 sits on pin 23 and uses P1234 and P1238, which closes the P123x block.
            newPin = New Pin
            With newPin
                .Number = 23
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Limit- 4"
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "P1234"
                    .InvertSwVariable = "P1238"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' These four outputs differ from the inputs above. Besides the hardware value
            ' variable, each has its own software value variable: hardware M766 to M769 and
            ' software M770 to M773, in step for outputs 1 to 4. Each also has an invert
            ' parameter, P215 to P218.
            newPin = New Pin
            ' Output 1 on pin 15 is built with New Output, while every item before it on this plug
            ' is an Input. The item variable still holds it as IItem, so the same property names
            ' are set on it.
            With newPin
                .Number = 15
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Output 1"
                    .Type = "NPN Output, 24VDC/1.0A"
                    .ValueHwVariable = "M766"
                    ' Of all the items on this plug, only the four outputs carry a
                    ' ValueSwVariable. The inputs above assign none.
                    .ValueSwVariable = "M770"
                    .InvertSwVariable = "P215"
                    ' The low level is set only on the outputs of this plug. The inputs above
                    ' leave it at the constructor default.
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Output 2 sits on pin 18 and pairs hardware M767 with software M771 and invert P216.
            newPin = New Pin
            With newPin
                .Number = 18
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Output 2"
                    .Type = "NPN Output, 24VDC/1.0A"
                    .ValueHwVariable = "M767"
                    .ValueSwVariable = "M771"
                    .InvertSwVariable = "P216"
                    ' CType converts the integer literal to a Byte before it is assigned. Every
                    ' low level set in this method is either 0 or 1.
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Output 3 sits on pin 21 and uses M768, M772 and P217.
            newPin = New Pin
            With newPin
                .Number = 21
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Output 3"
                    .Type = "NPN Output, 24VDC/1.0A"
                    .ValueHwVariable = "M768"
                    .ValueSwVariable = "M772"
                    .InvertSwVariable = "P217"
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Output 4 sits on pin 24, the highest pin on this plug, and uses M769, M773 and P218.
            newPin = New Pin
            With newPin
                .Number = 24
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Output 4"
                    .Type = "NPN Output, 24VDC/1.0A"
                    .ValueHwVariable = "M769"
                    .ValueSwVariable = "M773"
                    .InvertSwVariable = "P218"
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

        End With
        ' At this point the general plug holds sixteen pins, four per axis. It is registered under
        ' "Optional", not under its Key "O".
        result.PlugCollection.Add(newPlug.Name, newPlug)

#End Region

#Region "EMERGENCY"
        ' The Emergency plug groups the air valve, the brake, the air sensor and the emergency
        ' limit and external contacts. Almost all of its items explicitly clear InvertSwVariable,
        ' so they carry no software invert.
        newPlug = New Plug
        ' The Key "E" is also the first character of the EXE board keys E1 to E5. Whether, for
        ' example, Emergency pin 14 and EXE 1 pin 4 end up with distinct pin keys depends on how
        ' Pin.GetKey joins the plug key and the number.
        With newPlug
            .Name = "Emergency"
            .Key = "E" : .PinsCollection = New Pins
            newPin = New Pin
            With newPin
                ' The air valve sits on pin 6 and is the first of the two outputs on this plug.
                .Number = 6
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Air valve"
                    ' For the Main application the air valve gets an alias and its invert variable
                    ' is explicitly cleared. For every other application type no invert variable
                    ' is assigned here, so it keeps the constructor default.
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .NameAlias = "Air valve Main"
                        .InvertSwVariable = Nothing
                    End If
                    ' The type string is set after the Main branch. The branch assigns only
                    ' NameAlias and InvertSwVariable, so reordering these lines does not change
                    ' the result.
                    .Type = "PNP Output, 24VDC/0.5A"
                    .ValueHwVariable = "M967"
                    ' The air valve and Brake 1 both use low level 1, as does every contact input
                    ' on this plug.
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' Brake 1 sits on pin 22, the highest pin on the Emergency plug.
                .Number = 22
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Brake 1"
                    .Type = "PNP Output, 24VDC/0.5A"
                    .ValueHwVariable = "M962"
                    ' Brake 1 is the only output on the Emergency plug that is given a software
                    ' invert parameter.
                    .InvertSwVariable = "P392"
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' The air sensor sits on pin 16 and reads M976. For the Main application it shows
                ' the alias "Emerg Air sensor Main", but its key still uses the Name "Air sensor".
                .Number = 16
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Air sensor"
                    ' This single-line If sets only the alias. Unlike the air valve,
                    ' InvertSwVariable is cleared on the next lines for every application type.
                    If swapp = Vallerix.Services.AppTypes.Main Then .NameAlias = "Emerg Air sensor Main"
                    ' Every input on this plug is described as a voltage-free contact, unlike the
                    ' 24 V PNP inputs on the general plug.
                    .Type = "Voltage-free contact"
                    .ValueHwVariable = "M976"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' Emerg LIM X sits on pin 4, the lowest pin on this plug.
                .Number = 4
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    ' The emergency limit contacts for X, Y and Z read consecutive markers, M841
                    ' to M843. Their pins are not consecutive (4, 17 and 5).
                    .Name = "Emerg LIM X"
                    .Type = "Voltage-free contact"
                    .ValueHwVariable = "M841"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' Emerg LIM Y sits on pin 17 and reads M842, between the X and Z limits.
                .Number = 17
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Emerg LIM Y"
                    .Type = "Voltage-free contact"
                    .ValueHwVariable = "M842"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' Emerg LIM Z sits on pin 5, directly after the X limit on pin 4.
                .Number = 5
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Emerg LIM Z"
                    .Type = "Voltage-free contact"
                    .ValueHwVariable = "M843"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' Emerg LIM R sits on pin 15 and reads M844, continuing the M841 to M843 run of the X,
            ' Y and Z limit contacts.
            newPin = New Pin
            With newPin
                .Number = 15
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Emerg LIM R"
                    ' For the Main application this contact is shown as the second Z limit. The
                    ' key still uses the Name "Emerg LIM R".
                    If swapp = Vallerix.Services.AppTypes.Main Then .NameAlias = "Emerg LIM Z2"
                    .Type = "Voltage-free contact"
                    .ValueHwVariable = "M844"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' This is the external emergency contact. Its marker, M1040, sits next to the one read
            ' by the joystick plug's "Emerg power" item, M1041.
            newPin = New Pin
            With newPin
                ' Emerg Ext 1 sits on pin 14 and is the last item added to the Emergency plug.
                .Number = 14
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Emerg Ext 1"
                    .Type = "Voltage-free contact"
                    .ValueHwVariable = "M1040"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

        End With
        ' The Emergency plug ends up with eight pins: 4, 5, 6, 14, 15, 16, 17 and 22. They are
        ' added in the order 6, 22, 16, 4, 17, 5, 15, 14, not in ascending order.
        result.PlugCollection.Add(newPlug.Name, newPlug)

#End Region

#Region "JOYSTICK"
        ' The Joystick plug holds the slow/fast selector, a terminal output and the emergency
        ' inputs coming through the joystick cable.
        newPlug = New Plug
        ' The Joystick plug has the display Name "Joystick" and the key prefix "J". Its contents
        ' are the only part of the catalogue that depends on the swver argument.
        With newPlug
            .Name = "Joystick"
            .Key = "J" : .PinsCollection = New Pins
            newPin = New Pin
            With newPin
                ' Slow/fast sits on pin 25. No plug in this catalogue uses a higher pin number.
                .Number = 25
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    ' The slow/fast input sets no ValueHwLowLevel, unlike the other joystick
                    ' items.
                    .Name = "Slow/fast"
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M977"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' Terminal out 1 sits on pin 18 and is the only Output among the joystick items
                ' that are attached to pins. It reads M964 with low level 1.
                .Number = 18
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Terminal out 1"
                    .Type = "PNP Output, 24VDC"
                    .ValueHwVariable = "M964"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 24
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    ' Emerg in 1 sits on pin 24 and reads M978. Unlike the other joystick items,
                    ' it has no InvertSwVariable assignment, so it keeps whatever the Input
                    ' constructor sets.
                    .Name = "Emerg in 1"
                    .Type = "Voltage-free contact"
                    .ValueHwVariable = "M978"
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            ' The comparison is strictly greater than 31.35. Version 31.35 itself gets no pin 12,
            ' and 31.36 does. Because swver is a Double, a version passed as something like
            ' 31.3500001 also counts as newer. Callers must pass the value in the same numeric
            ' form this threshold assumes.
            If swver > 31.35 Then
                ' Only this branch adds pin 12, so the Joystick plug gains one PinsCollection
                ' entry when swver is above 31.35. Both items built inside the branch use pin
                ' number 12.
                newPin = New Pin
                With newPin
                    .Number = 12
                    .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                    item = New Input(controller)
                    With item

                        .Name = "Emerg in 2"
                        .Type = "Voltage-free contact"
                        .ValueHwVariable = "M813"
                        .InvertSwVariable = Nothing
                        .ValueHwLowLevel = CType(1, Byte)
                        .Pin = newPin.Number
                        .Plug = newPlug.Name
                        .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                    End With

                    ' The pin takes the Emerg in 2 input. Reassigning item on the next statement
                    ' does not change newPin.Item, which keeps its reference to that input.
                    newPin.Item = item
                    newPlug.PinsCollection.Add(newPin.Number, newPin)

                    ' This second item is built while newPin still refers to pin 12. Its Pin is
                    ' therefore 12 and its key comes from "J", 12 and "Enable Emerg in 2". It and
                    ' Emerg in 2 share the plug and the pin number, and their keys differ only by
                    ' name.
                    item = New Output(controller)
                    With item

                        ' "Enable Emerg in 2" is written through a P parameter (P1344) rather than
                        ' an M marker. Its type is "Internal" because it has no physical pin of
                        ' its own.
                        .Name = "Enable Emerg in 2"
                        .Type = "Internal"
                        .ValueHwVariable = "P1344"
                        .InvertSwVariable = Nothing
                        .ValueHwLowLevel = CType(1, Byte)
                        .Pin = newPin.Number
                        .Plug = newPlug.Name
                        .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                    End With

                End With
            End If

            ' This pin is never given a Number. Pin.GetKey, the item key and the
            ' PinsCollection.Add below therefore all use whatever Number a new Pin starts with.
            ' The item's own Pin is set to 0 separately, so the two values agree only if a new Pin
            ' also starts at 0.
            newPin = New Pin
            With newPin
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Emerg power"
                    .Type = "Voltage-free contact"
                    .ValueHwVariable = "M1041"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = 0
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

        End With
        result.PlugCollection.Add(newPlug.Name, newPlug)

#End Region

#Region "ENCODERBOARDS EXE"

        ' Each EXE encoder board n (1 to 4) exposes the same six signals on the same pins. The
        ' readhead limit is on pin 10, the second readhead limit on 11, the fail signal on 3, A on
        ' 6, B on 5 and the reference mark on 4. Only the controller variables change from board
        ' to board.
        newPlug = New Plug
        ' Each encoder board is its own plug named "EXE n" with key "En", so a lookup of a board's
        ' signals first selects the board by name and then the pin.
        With newPlug
            .Name = "EXE 1"
            .Key = "E1" : .PinsCollection = New Pins
            newPin = New Pin
            With newPin
                ' The readhead limit on pin 10 is added first. Each board's pins go in as 10, 11,
                ' 3, 6, 5, 4, not in ascending order, so code that lists a board by pin has to
                ' sort.
                .Number = 10
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Readhead Limit 1"
                    ' None of the six signals on an EXE board sets ValueHwLowLevel, so every one
                    ' of them keeps the Input constructor default.
                    .Type = "NPN Input, TTL Level"
                    ' Readhead limit n reads P125n and inverts through P125(n+4). The second limit
                    ' reads P126n and inverts through P126(n+4). Board 1 therefore uses
                    ' P1251/P1255 and P1261/P1265.
                    .ValueHwVariable = "P1251"
                    .InvertSwVariable = "P1255"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 11
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    ' The second limit's Name differs from the first only by the letter P after
                    ' "Limit". The two items' keys on one board therefore differ in both the pin
                    ' number and the name.
                    .Name = "Readhead LimitP 1"
                    .Type = "NPN Input, TTL Level"
                    .ValueHwVariable = "P1261"
                    .InvertSwVariable = "P1265"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 3
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    ' EXE Fail 1 sits on pin 3 and reads M821. Its invert variable is cleared,
                    ' just as it is for the A, B and reference-mark signals.
                    .Name = "EXE Fail 1"
                    .Type = "NPN Input, TTL Level"
                    ' The fail signals of boards 1 to 4 are M821 to M824 in order. Board 5 further
                    ' down uses M826, not M825.
                    .ValueHwVariable = "M821"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 6
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Input A 1"
                    ' A, B and the reference mark are typed "RS422, TTL", while the limits and the
                    ' fail signal are typed "NPN Input, TTL Level".
                    .Type = "RS422, TTL"
                    ' The A, B and reference-mark signals of board n are M3n17, M3n18 and M3n19.
                    ' Board 1 uses M3117 to M3119, and board 4 uses M3417 to M3419.
                    .ValueHwVariable = "M3117"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' Input B sits on pin 5, one below Input A on pin 6, and the reference mark sits
                ' on pin 4 below that.
                .Number = 5
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Input B 1"
                    .Type = "RS422, TTL"
                    .ValueHwVariable = "M3118"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 4
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Ref. Mark 1"
                    .Type = "RS422, TTL"
                    .ValueHwVariable = "M3119"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

        End With
        ' EXE 1 is registered with six pins under the name "EXE 1".
        result.PlugCollection.Add(newPlug.Name, newPlug)

        ' EXE 2 mirrors EXE 1 pin for pin. Only the key prefix, the names and the variable indices
        ' change. Keeping the plugs structurally identical lets code address a signal by board and
        ' pin alone.
        newPlug = New Plug
        ' EXE 2 fills the n = 2 case of each pattern: P1252/P1256, P1262/P1266, M822, and M3217 to
        ' M3219.
        With newPlug
            .Name = "EXE 2"
            .Key = "E2" : .PinsCollection = New Pins
            newPin = New Pin
            With newPin
                .Number = 10
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Readhead Limit 2"
                    .Type = "NPN Input, TTL Level"
                    .ValueHwVariable = "P1252"
                    .InvertSwVariable = "P1256"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 11
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Readhead LimitP 2"
                    .Type = "NPN Input, TTL Level"
                    .ValueHwVariable = "P1262"
                    .InvertSwVariable = "P1266"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 3
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "EXE Fail 2"
                    .Type = "NPN Input, TTL Level"
                    .ValueHwVariable = "M822"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 6
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Input A 2"
                    .Type = "RS422, TTL"
                    .ValueHwVariable = "M3217"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 5
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Input B 2"
                    .Type = "RS422, TTL"
                    .ValueHwVariable = "M3218"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 4
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Ref. Mark 2"
                    .Type = "RS422, TTL"
                    .ValueHwVariable = "M3219"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

        End With
        result.PlugCollection.Add(newPlug.Name, newPlug)

        newPlug = New Plug
        ' EXE 3 fills the n = 3 case: P1253/P1257, P1263/P1267, M823, and M3317 to M3319.
        With newPlug
            .Name = "EXE 3"
            .Key = "E3" : .PinsCollection = New Pins
            newPin = New Pin
            With newPin
                .Number = 10
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Readhead Limit 3"
                    .Type = "NPN Input, TTL Level"
                    .ValueHwVariable = "P1253"
                    .InvertSwVariable = "P1257"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 11
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Readhead LimitP 3"
                    .Type = "NPN Input, TTL Level"
                    .ValueHwVariable = "P1263"
                    .InvertSwVariable = "P1267"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 3
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "EXE Fail 3"
                    .Type = "NPN Input, TTL Level"
                    .ValueHwVariable = "M823"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 6
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Input A 3"
                    .Type = "RS422, TTL"
                    .ValueHwVariable = "M3317"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 5
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Input B 3"
                    .Type = "RS422, TTL"
                    .ValueHwVariable = "M3318"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 4
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Ref. Mark 3"
                    .Type = "RS422, TTL"
                    .ValueHwVariable = "M3319"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

        End With
        result.PlugCollection.Add(newPlug.Name, newPlug)

        newPlug = New Plug
        ' EXE 4 fills the n = 4 case: P1254/P1258, P1264/P1268, M824, and M3417 to M3419. Its
        ' invert parameters, P1258 and P1268, are the highest in the P125x and P126x runs.
        With newPlug
            .Name = "EXE 4"
            .Key = "E4" : .PinsCollection = New Pins
            newPin = New Pin
            With newPin
                .Number = 10
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Readhead Limit 4"
                    .Type = "NPN Input, TTL Level"
                    .ValueHwVariable = "P1254"
                    .InvertSwVariable = "P1258"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 11
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Readhead LimitP 4"
                    .Type = "NPN Input, TTL Level"
                    .ValueHwVariable = "P1264"
                    .InvertSwVariable = "P1268"
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 3
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "EXE Fail 4"
                    .Type = "NPN Input, TTL Level"
                    .ValueHwVariable = "M824"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 6
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Input A 4"
                    .Type = "RS422, TTL"
                    .ValueHwVariable = "M3417"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 5
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Input B 4"
                    .Type = "RS422, TTL"
                    .ValueHwVariable = "M3418"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 4
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "Ref. Mark 4"
                    .Type = "RS422, TTL"
                    .ValueHwVariable = "M3419"
                    .InvertSwVariable = Nothing
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

        End With
        ' EXE 4 is the last encoder board added for every application type.
        result.PlugCollection.Add(newPlug.Name, newPlug)

        ' The fifth encoder board exists only for the Main application. For any other application
        ' type PlugCollection has no "EXE 5" entry, and lookups of that name must handle its
        ' absence.
        If swapp = Vallerix.Services.AppTypes.Main Then
            ' EXE 5 keeps the same six pins (10, 11, 3, 6, 5, 4) and the same item names with the
            ' suffix 5. Code that addresses a board by pin therefore works for it just as for
            ' boards 1 to 4. Only its controller variables depart from the patterns used there.
            newPlug = New Plug
            With newPlug
                .Name = "EXE 5"
                .Key = "E5" : .PinsCollection = New Pins
                newPin = New Pin
                With newPin
                    .Number = 10
                    .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                    item = New Input(controller)
                    With item

                        .Name = "Readhead Limit 5"
                        .Type = "NPN Input, TTL Level"
                        ' Board 5 does not follow the P125x/P126x pattern of boards 1 to 4. Its
                        ' readhead limits use P2015 to P2018, with each value parameter directly
                        ' followed by its invert parameter.
                        .ValueHwVariable = "P2015"
                        .InvertSwVariable = "P2016"
                        .Pin = newPin.Number
                        .Plug = newPlug.Name
                        .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                    End With
                    newPin.Item = item
                    newPlug.PinsCollection.Add(newPin.Number, newPin)

                End With

                newPin = New Pin
                With newPin
                    .Number = 11
                    .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                    item = New Input(controller)
                    With item

                        .Name = "Readhead LimitP 5"
                        .Type = "NPN Input, TTL Level"
                        .ValueHwVariable = "P2017"
                        .InvertSwVariable = "P2018"
                        .Pin = newPin.Number
                        .Plug = newPlug.Name
                        .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                    End With
                    newPin.Item = item
                    newPlug.PinsCollection.Add(newPin.Number, newPin)

                End With

                newPin = New Pin
                With newPin
                    .Number = 3
                    .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                    item = New Input(controller)
                    With item

                        .Name = "EXE Fail 5"
                        .Type = "NPN Input, TTL Level"
                        .ValueHwVariable = "M826"
                        .InvertSwVariable = Nothing
                        .Pin = newPin.Number
                        .Plug = newPlug.Name
                        .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                    End With
                    newPin.Item = item
                    newPlug.PinsCollection.Add(newPin.Number, newPin)

                End With

                newPin = New Pin
                With newPin
                    .Number = 6
                    .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                    item = New Input(controller)
                    With item

                        .Name = "Input A 5"
                        .Type = "RS422, TTL"
                        ' The A, B and reference-mark signals of board 5 follow the M3n17 to M3n19
                        ' pattern with n = 6, not 5 (M3617 to M3619).
                        .ValueHwVariable = "M3617"
                        .InvertSwVariable = Nothing
                        .Pin = newPin.Number
                        .Plug = newPlug.Name
                        .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                    End With
                    newPin.Item = item
                    newPlug.PinsCollection.Add(newPin.Number, newPin)

                End With

                newPin = New Pin
                With newPin
                    .Number = 5
                    .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                    item = New Input(controller)
                    With item

                        .Name = "Input B 5"
                        .Type = "RS422, TTL"
                        .ValueHwVariable = "M3618"
                        .InvertSwVariable = Nothing
                        .Pin = newPin.Number
                        .Plug = newPlug.Name
                        .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                    End With
                    newPin.Item = item
                    newPlug.PinsCollection.Add(newPin.Number, newPin)

                End With

                newPin = New Pin
                With newPin
                    .Number = 4
                    .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                    item = New Input(controller)
                    With item

                        .Name = "Ref. Mark 5"
                        .Type = "RS422, TTL"
                        .ValueHwVariable = "M3619"
                        .InvertSwVariable = Nothing
                        .Pin = newPin.Number
                        .Plug = newPlug.Name
                        .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                    End With
                    newPin.Item = item
                    newPlug.PinsCollection.Add(newPin.Number, newPin)

                End With

            End With
            ' EXE 5 is registered only inside this branch, so for every other application type no
            ' plug with the key prefix "E5" exists either.
            result.PlugCollection.Add(newPlug.Name, newPlug)
        End If

#End Region

#Region "8 IN / 8 OUT"

        ' The digital I/O plug maps eight inputs to consecutive markers M138 to M145 and eight
        ' outputs to consecutive markers M130 to M137. Input k uses M(137+k) and output k uses
        ' M(129+k). For example, In 5 is M142 and Out 3 is M132.
        newPlug = New Plug
        ' The plug's display Name and its Key "8IO" differ. The collection lookup uses "8 IN / 8
        ' OUT", while keys of its pins and items start with "8IO".
        With newPlug
            .Name = "8 IN / 8 OUT"
            ' Inputs sit on pins 1, 2, 4, 5, 7, 8, 10 and 11, so every third pin is skipped.
            ' Outputs sit on pins 14, 15, 16, 17, 18, 20, 21 and 23.
            .Key = "8IO" : .PinsCollection = New Pins
            newPin = New Pin
            With newPin
                ' In 1 sits on pin 1 and reads M138 (137+1).
                .Number = 1
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "In 1"
                    ' For the Main application each of these inputs gets a function-specific alias
                    ' and an explicitly cleared invert variable. For other application types no
                    ' alias is set and InvertSwVariable keeps the constructor default.
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .NameAlias = "Door(1) closed"
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M138"
                    ' Every item on this plug uses low level 0, while the Emergency, Joystick and
                    ' PICS items use 1. Copying an item between these plugs therefore means
                    ' checking this value too.
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 2
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "In 2"
                    ' In 2 sits on pin 2 and reads M139. For the Main application, In 1 and In 2
                    ' are the closed and open inputs of door 1.
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .NameAlias = "Door(1) open"
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M139"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 4
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "In 3"
                    ' In 3 moves to pin 4, skipping pin 3, and reads M140 (137+3). For Main it is
                    ' the closed input of door 2.
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .NameAlias = "Door(2) closed"
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M140"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 5
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "In 4"
                    ' In 4 sits on pin 5 and reads M141. For Main it is the open input of door 2.
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .NameAlias = "Door(2) open"
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M141"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 7
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "In 5"
                    ' In 5 sits on pin 7 and reads M142 (137+5). For Main it is shown as "Key
                    ' switch".
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .NameAlias = "Key switch"
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M142"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 8
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "In 6"
                    ' In 6 sits on pin 8 and reads M143. Its Main alias "Air sensor Clamp" belongs
                    ' to a different input from the Emergency plug's air sensor on M976.
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .NameAlias = "Air sensor Clamp"
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M143"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 10
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "In 7"
                    ' In 7 sits on pin 10 and reads M144.
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .NameAlias = "Doors error"
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M144"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 11
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "In 8"
                    ' In 8 sits on pin 11 and reads M145, the top of the M138 to M145 run.
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .NameAlias = "Radiation"
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M145"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' Out 1 sits on pin 14 and reads M130 (129+1). It is the first output pin on this
                ' plug.
                .Number = 14
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                ' The outputs on this plug set only ValueHwVariable. Unlike the outputs on the
                ' general 24 V plug and on PICS, they have no separate software value variable.
                item = New Output(controller)
                With item

                    .Name = "Out 1"
                    ' For Main, the command for door n is Out n, and its closed and open inputs
                    ' are In (2n-1) and In 2n. Door 1 is therefore Out 1 with In 1 and In 2, and
                    ' door 2 is Out 2 with In 3 and In 4.
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .NameAlias = "Door(1) cmd"
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M130"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 15
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Out 2"
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .NameAlias = "Door(2) cmd"
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M131"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' Out 3 sits on pin 16 and reads M132 (129+3). For Main it is shown as "FW
                ' running".
                .Number = 16
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Out 3"
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .NameAlias = "FW running"
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M132"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' Out 4 sits on pin 17 and reads M133. For Main it is shown as "Cabin light".
                .Number = 17
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Out 4"
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .NameAlias = "Cabin light"
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M133"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' Out 5 sits on pin 18 and reads M134. Output pins 14 to 18 are consecutive. After
                ' that the plug skips pins 19 and 22: Out 6 is on pin 20, Out 7 on 21 and Out 8 on
                ' 23.
                .Number = 18
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    ' Outputs 5 to 8 get no alias for the Main application. Only their invert
                    ' variable is cleared, so they keep their generic names.
                    .Name = "Out 5"
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M134"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 20
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Out 6"
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M135"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 21
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Out 7"
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M136"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 23
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Out 8"
                    If swapp = Vallerix.Services.AppTypes.Main Then
                        .InvertSwVariable = Nothing
                    End If
                    .Type = "PNP Input, 24VDC"
                    .ValueHwVariable = "M137"
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

        End With
        ' The digital plug is registered with sixteen pins, eight inputs followed by eight
        ' outputs.
        result.PlugCollection.Add(newPlug.Name, newPlug)

#End Region

#Region "PICS"

        ' The PICS plug and the two AVBoard plugs use an empty Key. Their pin keys and item keys
        ' are therefore built from the pin number alone, plus the name for items, with no plug
        ' prefix.
        newPlug = New Plug
        With newPlug
            .Name = "PICS" : .Key = ""
            .PinsCollection = New Pins
            newPin = New Pin
            With newPin
                ' EMERG sits on pin 1 and reads hardware M988 with software M996 (988+8).
                .Number = 1
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "EMERG"
                    ' The Type of every PICS item is left as Nothing. Any code that displays or
                    ' parses Type has to accept a missing value here.
                    .Type = Nothing
                    .ValueHwVariable = "M988"
                    ' Each PICS output pairs a hardware marker with a software value variable.
                    ' EMERG, PPOFF, ERROR and HALT use M988/M996, M984/M992, M987/M995 and
                    ' M986/M994, so each software marker sits eight above its hardware marker.
                    ' PDAMP and LED OFF do not follow that offset.
                    .ValueSwVariable = "M996"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' PPOFF sits on pin 2 and reads M984 with software M992 (984+8).
                .Number = 2
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "PPOFF"
                    .Type = Nothing
                    .ValueHwVariable = "M984"
                    .ValueSwVariable = "M992"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' ERROR sits on pin 4 and reads M987 with software M995.
                .Number = 4
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "ERROR"
                    .Type = Nothing
                    .ValueHwVariable = "M987"
                    .ValueSwVariable = "M995"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' HALT sits on pin 6 and reads M986 with software M994.
                .Number = 6
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "HALT"
                    .Type = Nothing
                    .ValueHwVariable = "M986"
                    .ValueSwVariable = "M994"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 7
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "PDAMP"
                    .Type = Nothing
                    .ValueHwVariable = "M985"
                    ' Following the +8 offset, PDAMP's hardware M985 would pair with M993. Its
                    ' software variable is M915 instead.
                    .ValueSwVariable = "M915"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 8
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "LED OFF"
                    .Type = Nothing
                    .ValueHwVariable = "M991"
                    ' The software value for LED OFF is a P parameter (P297), not an M marker as
                    ' on the other PICS outputs.
                    .ValueSwVariable = "P297"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 9
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    ' READ sits on pin 9, the highest pin on the PICS plug.
                    .Name = "READ"
                    .Type = Nothing
                    .ValueHwVariable = "M997"
                    ' READ has no software value variable and is driven only through its hardware
                    ' marker.
                    .ValueSwVariable = Nothing
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(1, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' SYNC on pin 5 is added last, so the PICS PinsCollection receives its pins in the
                ' order 1, 2, 4, 6, 7, 8, 9, 5. Pin 3 carries no item.
                .Number = 5
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                ' SYNC is the only input on PICS. It uses low level 0, while all the PICS outputs
                ' use 1.
                item = New Input(controller)
                With item

                    .Name = "SYNC"
                    .Type = Nothing
                    .ValueHwVariable = "M311"
                    .ValueSwVariable = Nothing
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

        End With
        ' PICS is registered with eight pins, seven outputs and one input.
        result.PlugCollection.Add(newPlug.Name, newPlug)

        ' Nothing between the PICS region and here reassigns newPlug or newPin, so they still
        ' refer to the PICS plug and its SYNC pin. Those two objects supply the Plug and Key
        ' values of this item and the two items after it.
        item = New Input(controller)
        With item

            .Name = "PRO Relais"
            .Type = "Internal signal"
            .ValueHwVariable = "M1043"
            .InvertSwVariable = Nothing
            .ValueHwLowLevel = CType(1, Byte)
            .Pin = 0
            ' The item records "PICS" as its plug, taken from the plug built just above.
            .Plug = newPlug.Name
            ' The key parts are the PICS Key "", the SYNC pin's Number 5 and the name "PRO
            ' Relais".
            .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

        End With

        item = New Input(controller)
        With item

            ' BASE Relais reads M1042. Together with M1040 (Emerg Ext 1), M1041 (Emerg power) and
            ' M1043 (PRO Relais) it completes a run of four consecutive markers.
            .Name = "BASE Relais"
            .Type = "Internal signal"
            .ValueHwVariable = "M1042"
            .InvertSwVariable = Nothing
            .ValueHwLowLevel = CType(1, Byte)
            .Pin = 0
            .Plug = newPlug.Name
            .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

        End With

        ' Override is built as an Output, unlike the two relay items before it. It reads M966 and
        ' uses low level 1.
        item = New Output(controller)
        With item

            .Name = "Override"
            .Type = "Internal signal"
            .ValueHwVariable = "M966"
            .InvertSwVariable = Nothing
            .ValueHwLowLevel = CType(1, Byte)
            .Pin = 0
            .Plug = newPlug.Name
            ' Like the two relay items, its key parts are "", 5 and its own name "Override".
            .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

        End With


#End Region

#Region "AVBoard Motor"

        ' The motor connector of the AVBoard carries two brake outputs. They use M1345 and M1445,
        ' so brake 1x and 1(x+1) differ by 100 in the marker number.
        newPlug = New Plug
        With newPlug
            ' The motor connector's Name and its empty Key are assigned on one line. The empty key
            ' prefix is shared with PICS and the encoder connector.
            .Name = "AVBoard Motor X8" : .Key = ""
            .PinsCollection = New Pins
            newPin = New Pin
            With newPin
                ' Brake 11 sits on pin 16 and reads M1345. It sets ValueSwVariable to Nothing
                ' explicitly, unlike the outputs on the general plug and on PICS.
                .Number = 16
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Brake 11"
                    .Type = "Output, 24V"
                    .ValueHwVariable = "M1345"
                    .ValueSwVariable = Nothing
                    .InvertSwVariable = Nothing
                    ' Both brakes here use low level 0, while Brake 1 on the Emergency plug uses
                    ' 1.
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' Brake 12 sits on pin 17 and reads M1445, 100 above Brake 11's marker.
                .Number = 17
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Output(controller)
                With item

                    .Name = "Brake 12"
                    .Type = "Output, 24V"
                    .ValueHwVariable = "M1445"
                    .ValueSwVariable = Nothing
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

        End With
        ' The motor connector is registered with its two brake pins, 16 and 17.
        result.PlugCollection.Add(newPlug.Name, newPlug)

#End Region

#Region "AVBoard Encoder"

        ' The encoder connector of the AVBoard exposes six 5 V inputs on pins 11 to 16. Inputs 1
        ' to 3 use M1346 to M1348 and inputs 4 to 6 use M1446 to M1448, mirroring the 100-apart
        ' pattern of the two brake outputs.
        newPlug = New Plug
        With newPlug
            ' This plug shares the empty Key with the motor connector and PICS. As a result, pins
            ' with the same number on these plugs pass identical arguments to Pin.GetKey: motor
            ' pin 16 and encoder pin 16 both call it with "" and 16. Their item keys still differ
            ' because the names differ.
            .Name = "AVBoard Encoder X9" : .Key = ""
            .PinsCollection = New Pins
            newPin = New Pin
            With newPin
                ' IO IN k sits on pin 10+k. IO IN 1 is therefore pin 11 and reads M1346.
                .Number = 11
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "IO IN 1"
                    ' These are the only 5 V inputs in the catalogue. Every one of them uses low
                    ' level 0.
                    .Type = "Input, 5V"
                    .ValueHwVariable = "M1346"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 12
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "IO IN 2"
                    .Type = "Input, 5V"
                    .ValueHwVariable = "M1347"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 13
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "IO IN 3"
                    .Type = "Input, 5V"
                    .ValueHwVariable = "M1348"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' IO IN 4 sits on pin 14 and reads M1446, exactly 100 above IO IN 1's M1346. This
                ' is where the marker numbering jumps from the 134x block to the 144x block.
                .Number = 14
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "IO IN 4"
                    .Type = "Input, 5V"
                    .ValueHwVariable = "M1446"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                .Number = 15
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "IO IN 5"
                    .Type = "Input, 5V"
                    .ValueHwVariable = "M1447"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

            newPin = New Pin
            With newPin
                ' IO IN 6 sits on pin 16 and reads M1448. It shares pin number 16 with Brake 11 on
                ' the motor connector.
                .Number = 16
                .Key = Pin.GetKey(newPlug.Key, newPin.Number)
                item = New Input(controller)
                With item

                    .Name = "IO IN 6"
                    .Type = "Input, 5V"
                    .ValueHwVariable = "M1448"
                    .InvertSwVariable = Nothing
                    .ValueHwLowLevel = CType(0, Byte)
                    .Pin = newPin.Number
                    .Plug = newPlug.Name
                    .Key = ItemBase.GetKey(newPlug.Key, newPin.Number, item.Name)

                End With
                newPin.Item = item
                newPlug.PinsCollection.Add(newPin.Number, newPin)

            End With

        End With
        ' This plug is registered under "AVBoard Motor X8" and "AVBoard Encoder X9" style display
        ' names that include the connector designator. Lookups must use the full name.
        result.PlugCollection.Add(newPlug.Name, newPlug)

#End Region

        ' For the Main application the returned IOs holds thirteen plugs, and for any other
        ' application type it holds twelve, because EXE 5 is the only plug whose presence depends
        ' on swapp. swver changes only how many pins the Joystick plug has.
        Return result

    End Function

#End Region

End Class
End Namespace
