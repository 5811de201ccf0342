' Translates the numeric codes found in item and nano data into readable names, using Hashtables
' that the constructor fills once and that no other member of the class writes to. The constructor
' loads each table entry by entry and, as its last step, builds AttributeNums by inverting
' AttributeNames, so name-to-number lookups rely on that table being filled first. Most public
' methods look up one table by an Integer key and, when the key is absent, either build a prefixed
' fallback such as Func_53001 or return Nothing. AttributeValue picks a value table from the
' attribute number, and decodes the Features bitmask bit by bit through CheckBit.
Option Strict On

''' <summary>
''' Each instance fills its own private set of tables in New, since none of the fields is Shared, so
''' two instances hold separate but identical data. After construction the tables are only read, so
''' one instance can serve any number of lookups.
''' </summary>
Public Class Lookup
    ''' <summary>
    ''' Keyed by boxed Integer function numbers from 53002 upward, with gaps. FuncName reads it, and
    ''' any number without an entry becomes the text Func_ followed by the number.
    ''' </summary>
    Dim FunctionNames As New Hashtable
    ''' <summary>
    ''' Keyed by Integer event numbers with gaps (for example 1 and 6 are absent). OnName reads it
    ''' and falls back to On_ plus the number.
    ''' </summary>
    Dim OnNames As New Hashtable
    ''' <summary>
    ''' Keyed by Integer action numbers: 0 to 34 without gaps, then a few higher values. ActionName
    ''' reads it and falls back to Action_ plus the number.
    ''' </summary>
    Dim ActionNames As New Hashtable
    ''' <summary>
    ''' Keyed by Integer operator numbers 0 to 75, plus 100 and 999. OpName reads it and falls back
    ''' to Op_ plus the number.
    ''' </summary>
    Dim OperatorNames As New Hashtable
    ''' <summary>
    ''' Keyed by bit position 0 to 31, one name per bit of a 32-bit flag word. CanFlagName returns
    ''' the stored text directly, with no fallback for positions outside that range.
    ''' </summary>
    Dim CanFlagNames As New Hashtable
    ''' <summary>
    ''' Keyed by bit position 0 to 31. FlagName returns the stored text directly, so a position
    ''' outside 0 to 31 gives Nothing.
    ''' </summary>
    Dim FlagNames As New Hashtable
    ''' <summary>
    ''' Keyed by bit position 0 to 31, like FlagNames. Positions without a specific name hold
    ''' NanoFlag_ plus the position, so every position in that range has some text.
    ''' </summary>
    Dim NanoFlagNames As New Hashtable
    ''' <summary>
    ''' Keyed by placement position starting at 1, not at 0. PlacementWeaponFlagName returns the
    ''' stored text directly, so position 0 or anything above 15 gives Nothing.
    ''' </summary>
    Dim PlacementWeaponFlagNames As New Hashtable
    ''' <summary>
    ''' Keyed by placement position 1 to 15. It shares some names with the implant table (Head,
    ''' Chest, Legs and others) but at different positions, so the right table must be chosen by
    ''' equipment kind.
    ''' </summary>
    Dim PlacementArmorFlagNames As New Hashtable
    ''' <summary>
    ''' Keyed by placement position 1 to 13, two fewer entries than the weapon and armor tables.
    ''' </summary>
    Dim PlacementImplantFlagNames As New Hashtable
    ''' <summary>
    ''' Keyed by Integer attribute number. AttributeName reads it, and AttributeValue also reads it
    ''' for attributes whose value is itself an attribute number (DamageType and InitiativeType).
    ''' Some names are repeated under different numbers.
    ''' </summary>
    Dim AttributeNames As New Hashtable
    ''' <summary>
    ''' Reverse of AttributeNames: keyed by the stored name text and holding the Integer attribute
    ''' number. It is built at the end of New and read by AttributeNum. Keys are compared
    ''' case-sensitively by the Hashtable.
    ''' </summary>
    Dim AttributeNums As New Hashtable
    ''' <summary>
    ''' Values of attribute 76, keyed 0 to 5 and read by AttributeValue.
    ''' </summary>
    Dim EquipmentPageNames As New Hashtable
    ''' <summary>
    ''' Values of attributes 60 and 368, keyed 0 to 15.
    ''' </summary>
    Dim ProfessionNames As New Hashtable
    ''' <summary>
    ''' Values of attributes 4 and 367, keyed 0 to 7.
    ''' </summary>
    Dim BreedNames As New Hashtable
    ''' <summary>
    ''' Values of attributes 59 and 369, keyed 0 to 3.
    ''' </summary>
    Dim GenderNames As New Hashtable
    ''' <summary>
    ''' Values of attributes 33 and 213, keyed 0 to 7.
    ''' </summary>
    Dim SideNames As New Hashtable
    ''' <summary>
    ''' Sparse table keyed 1, 2, 3, 14 and 23. TargetName supplies Target_ plus the number for every
    ''' other value.
    ''' </summary>
    Dim TargetNames As New Hashtable
    ''' <summary>
    ''' Values of attribute 405, keyed 1 to 5. A value of 0 has no entry, so AttributeValue shows it
    ''' as "0".
    ''' </summary>
    Dim SchoolNames As New Hashtable
    ''' <summary>
    ''' Values of attribute 251, keyed by specific counter codes rather than a range. Any other
    ''' count is shown as its number.
    ''' </summary>
    Dim PetCounterNames As New Hashtable
    ''' <summary>
    ''' Values of attribute 471. Each key is a single bit, or 0 for none.
    ''' </summary>
    Dim MapsANames As New Hashtable
    ''' <summary>
    ''' Values of attribute 472. Each key is a single bit, or 0 for none, with no entries for bits
    ''' 15 to 23.
    ''' </summary>
    Dim MapsBNames As New Hashtable
    ''' <summary>
    ''' Values of attribute 47, keyed 0 to 2.
    ''' </summary>
    Dim FatnessNames As New Hashtable
    ''' <summary>
    ''' Values of attribute 470. Each key is a single bit from 1 to 16, or 0 for none.
    ''' </summary>
    Dim MapOptionNames As New Hashtable
    ''' <summary>
    ''' Names for bits of attribute 224 (Features), keyed by bit position. It has gaps at 16, 20 to
    ''' 23, 25 and 27 to 31, which AttributeValue shows as Feature_ plus the position.
    ''' </summary>
    Dim FeatureNames As New Hashtable
    ''' <summary>
    ''' Keyed 1 to 12, in the same Integer-key form as the other tables.
    ''' </summary>
    Dim StatusNames As New Hashtable
    ''' <summary>
    ''' Keyed 1 to 36, in the same Integer-key form as the other tables.
    ''' </summary>
    Dim Status2Names As New Hashtable

    ''' <summary>
    ''' Builds a mask for the requested position and compares the masked input with it. Positions 0
    ''' to 30 use a power of two, and position 31 uses a hex literal. Any position above 31 skips
    ''' both branches and yields False.
    ''' </summary>
    Private Function CheckBit(ByVal InputValue As Long, ByVal Position As Integer) As Boolean
        'Returns true or false depending on whether the bit at Position of InputValue is set or not.
        Dim Result As Boolean = False

        ' &H80000000 is an Integer literal with the value -2147483648. When it meets a Long it
        ' widens with sign extension to a mask with bits 31 to 63 set. So this test is True only
        ' when InputValue has all of bits 31 to 63 set. That holds for -2147483648 or -1, but not
        ' for the positive Long 2147483648.
        If Position = 31 Then
            If (InputValue And &H80000000) = &H80000000 Then
                Result = True
            End If
        ElseIf Position < 31 Then
            ' 2 ^ Position is a Double, so CLng makes it usable with And, and the comparison
            ' widens the Long back to Double. For InputValue 5 and Position 2: 5 And 4 = 4, which
            ' equals 4.0, so the result is True. For Position 1: 5 And 2 = 0, so False. A negative
            ' Position gives a fraction that CLng rounds to 0, so the result is always False.
            If (InputValue And CLng(2 ^ Position)) = 2 ^ Position Then
                Result = True
            End If
        End If

        ' Result starts as False, so only the two matching branches can set it to True.
        Return Result
    End Function

    ''' <summary>
    ''' Every table is filled with Hashtable.Add, which throws ArgumentException on a key already
    ''' present. Adding the same key twice to any one table would make construction fail, while
    ''' repeating a name under a different key is accepted. The reverse map is built last and
    ''' depends on AttributeNames being complete.
    ''' </summary>
    Public Sub New()
        'Constructor just adds all the bits of information to the lookup tables.

        SchoolNames.Add(1, "Combat")
        SchoolNames.Add(2, "Medical")
        SchoolNames.Add(3, "Protection")
        SchoolNames.Add(4, "Psi")
        SchoolNames.Add(5, "Space")

        ' Keys are exact counter codes, so AttributeValue(251, 7002) gives "Has At Most 1
        ' Mindcontrolled Pets". Any value not listed, such as 2, falls back to the text "2".
        PetCounterNames.Add(0, "Has Exactly 0 Pets")
        PetCounterNames.Add(1, "Has At Most 0 Regular Pets")
        PetCounterNames.Add(1001, "Has At Most 0 Healing Pets")
        PetCounterNames.Add(2001, "Has At Most 0 Psychosis Pets")
        PetCounterNames.Add(7001, "Has At Most 0 Mindcontrolled Pets")
        PetCounterNames.Add(7002, "Has At Most 1 Mindcontrolled Pets")

        ' AttributeValue matches the whole value against one key. A value with a single bit, such
        ' as 16, gives "Avalon". A combined value such as 3 (bits 0 and 1) has no key and is shown
        ' as "3", not split into names.
        MapsANames.Add(0, "None")
        MapsANames.Add(1, "4 Holes")
        MapsANames.Add(2, "Aegean")
        MapsANames.Add(4, "Athen Shire")
        MapsANames.Add(8, "Athen West")
        MapsANames.Add(16, "Avalon")
        MapsANames.Add(32, "Belial Forest")
        MapsANames.Add(64, "Broken Shores")
        MapsANames.Add(128, "Central Artery Valley")
        MapsANames.Add(256, "Deep Artery Valley")
        MapsANames.Add(512, "Eastern Fouls Plains")
        MapsANames.Add(1024, "Galway County")
        MapsANames.Add(2048, "Lush Fields")
        MapsANames.Add(4096, "Milky Way")
        MapsANames.Add(8192, "Mort")
        MapsANames.Add(16384, "Newland")
        MapsANames.Add(32768, "Omni Forest")
        MapsANames.Add(65536, "Omni-1 Entertainment District")
        MapsANames.Add(131072, "Perpetual Wastelands")
        MapsANames.Add(262144, "Pleasant Meadows")
        MapsANames.Add(524288, "Southern Artery Valley")
        MapsANames.Add(1048576, "Southern Fouls Hills")
        MapsANames.Add(2097152, "Stret East Bank")
        MapsANames.Add(4194304, "The Longest Road")
        MapsANames.Add(8388608, "Tir City")
        MapsANames.Add(16777216, "Tir County")
        MapsANames.Add(33554432, "Upper Stret East Bank")
        MapsANames.Add(67108864, "Varmint Woods")
        MapsANames.Add(134217728, "Andromeda")
        MapsANames.Add(268435456, "Old Athen")
        MapsANames.Add(536870912, "Bay of Rome")
        MapsANames.Add(1073741824, "Clondyke")
        ' This key is the Integer -2147483648, not 2147483648. In AttributeValue, CInt(AttrValue)
        ' reaches it only when AttrValue is -2147483648. A Long of 2147483648 throws
        ' OverflowException in CInt before any lookup.
        MapsANames.Add(&H80000000, "Dry Wastes")

        ' Same exact-value rule as MapsANames: only 0 or one of the listed single bits gives a
        ' name, and any other value is shown as its number.
        MapsBNames.Add(0, "None")
        MapsBNames.Add(1, "Omni-1 - HQ")
        MapsBNames.Add(2, "Omni-1 - Trade")
        MapsBNames.Add(4, "Plains of Salt")
        MapsBNames.Add(8, "Rome Blue District")
        MapsBNames.Add(16, "Rome Green District")
        MapsBNames.Add(32, "Rome Red District")
        MapsBNames.Add(64, "Stret West Bank")
        MapsBNames.Add(128, "The Reck")
        MapsBNames.Add(256, "The Spur")
        MapsBNames.Add(512, "Three Craters")
        MapsBNames.Add(1024, "Broken Crest")
        MapsBNames.Add(2048, "Borealis City")
        MapsBNames.Add(4096, "Newland City")
        MapsBNames.Add(8192, "Gangly Mountains")
        MapsBNames.Add(16384, "Galway County")
        ' Bits 15 to 23 (32768 to 8388608) have no entry, so those values are shown as numbers by
        ' AttributeValue.
        MapsBNames.Add(16777216, "Greater Tir County")
        MapsBNames.Add(33554432, "Greater Omni Forest")
        MapsBNames.Add(67108864, "Galway Shire")
        MapsBNames.Add(134217728, "Holes in the Wall")
        MapsBNames.Add(268435456, "Mutant Domain")
        MapsBNames.Add(536870912, "Newland Desert")
        MapsBNames.Add(1073741824, "Wailing Wastes")
        ' Like the last MapsANames entry, this key is the Integer -2147483648.
        MapsBNames.Add(&H80000000, "Wartorn Valley")

        ' AttributeValue(47, 1) gives "Normal". Any value outside 0 to 2 is shown as its number.
        FatnessNames.Add(0, "Thin")
        FatnessNames.Add(1, "Normal")
        FatnessNames.Add(2, "Fat")

        ' Same exact-value rule as the map tables: a combined value such as 6 is shown as "6", not
        ' "Monsters, People".
        MapOptionNames.Add(0, "None")
        MapOptionNames.Add(1, "Side")
        MapOptionNames.Add(2, "Monsters")
        MapOptionNames.Add(4, "People")
        MapOptionNames.Add(8, "Machines")
        MapOptionNames.Add(16, "Arrow")

        ' Treeview root's don't really exist per se, the value is just based on the root instance.
        EquipmentPageNames.Add(0, "Misc")
        EquipmentPageNames.Add(1, "Weapon")
        EquipmentPageNames.Add(2, "Armor")
        EquipmentPageNames.Add(3, "Implant")
        EquipmentPageNames.Add(4, "NPC")
        EquipmentPageNames.Add(5, "Spirit")

        ' Placement is a set of flags, so it is hard to place a caption by it. Here are the names.
        PlacementWeaponFlagNames.Add(1, "HUD1")
        PlacementWeaponFlagNames.Add(2, "HUD3")
        PlacementWeaponFlagNames.Add(3, "UTIL1")
        PlacementWeaponFlagNames.Add(4, "UTIL2")
        PlacementWeaponFlagNames.Add(5, "UTIL3")
        PlacementWeaponFlagNames.Add(6, "RightHand")
        PlacementWeaponFlagNames.Add(7, "BELT")
        PlacementWeaponFlagNames.Add(8, "LeftHand")
        PlacementWeaponFlagNames.Add(9, "NCU1")
        PlacementWeaponFlagNames.Add(10, "NCU2")
        PlacementWeaponFlagNames.Add(11, "NCU3")
        PlacementWeaponFlagNames.Add(12, "NCU4")
        PlacementWeaponFlagNames.Add(13, "NCU5")
        PlacementWeaponFlagNames.Add(14, "NCU6")
        PlacementWeaponFlagNames.Add(15, "HUD2")

        ' Position 8 is Hands and 14 is Feet, with the paired left and right slots around them.
        ' Positions outside 1 to 15 return Nothing from PlacementArmorFlagName.
        PlacementArmorFlagNames.Add(1, "Neck")
        PlacementArmorFlagNames.Add(2, "Head")
        PlacementArmorFlagNames.Add(3, "Back")
        PlacementArmorFlagNames.Add(4, "RightShoulder")
        PlacementArmorFlagNames.Add(5, "Chest")
        PlacementArmorFlagNames.Add(6, "LeftShoulder")
        PlacementArmorFlagNames.Add(7, "RightArm")
        PlacementArmorFlagNames.Add(8, "Hands")
        PlacementArmorFlagNames.Add(9, "LeftArm")
        PlacementArmorFlagNames.Add(10, "RightWrist")
        PlacementArmorFlagNames.Add(11, "Legs")
        PlacementArmorFlagNames.Add(12, "LeftWrist")
        PlacementArmorFlagNames.Add(13, "RightFinger")
        PlacementArmorFlagNames.Add(14, "Feet")
        PlacementArmorFlagNames.Add(15, "LeftFinger")

        ' Thirteen positions only, so PlacementImplantFlagName(14) and
        ' PlacementImplantFlagName(15) return Nothing even though the other placement tables use
        ' those positions.
        PlacementImplantFlagNames.Add(1, "Eye")
        PlacementImplantFlagNames.Add(2, "Head")
        PlacementImplantFlagNames.Add(3, "Ear")
        PlacementImplantFlagNames.Add(4, "RightArm")
        PlacementImplantFlagNames.Add(5, "Chest")
        PlacementImplantFlagNames.Add(6, "LeftArm")
        PlacementImplantFlagNames.Add(7, "RightWrist")
        PlacementImplantFlagNames.Add(8, "Waist")
        PlacementImplantFlagNames.Add(9, "LeftWrist")
        PlacementImplantFlagNames.Add(10, "RightHand")
        PlacementImplantFlagNames.Add(11, "Legs")
        PlacementImplantFlagNames.Add(12, "LeftHand")
        PlacementImplantFlagNames.Add(13, "Feet")

        ' Item flags are set depending on the bit that is to be set. This sets the names of
        '  the bits.
        FlagNames.Add(0, "VisibleFlag")
        FlagNames.Add(1, "ModifiedDescription")
        FlagNames.Add(2, "ModifiedName")
        FlagNames.Add(3, "CanBeTemplateItem")
        FlagNames.Add(4, "TurnOnUse")
        FlagNames.Add(5, "HasMultipleCount")
        FlagNames.Add(6, "LockedFlag")
        FlagNames.Add(7, "OpenFlag")
        FlagNames.Add(8, "ItemSocialArmour")
        FlagNames.Add(9, "TellCollision")
        FlagNames.Add(10, "NoSelectionIndicator")
        FlagNames.Add(11, "UseEmptyDestruct")
        FlagNames.Add(12, "Stationary")
        FlagNames.Add(13, "Repulsive")
        FlagNames.Add(14, "DefaultTarget")
        FlagNames.Add(15, "ItemTextureOverride")
        FlagNames.Add(16, "NanoIsBuff")
        FlagNames.Add(17, "HasAnimation")
        FlagNames.Add(18, "HasRotation")
        FlagNames.Add(19, "WantCollision")
        FlagNames.Add(20, "WantSignals")
        FlagNames.Add(21, "HasSentFirstIIR")
        FlagNames.Add(22, "HasEnergy")
        FlagNames.Add(23, "MirrorInLeftHand")
        FlagNames.Add(24, "IllegalClan")
        FlagNames.Add(25, "IllegalOmni")
        FlagNames.Add(26, "NoDrop")
        FlagNames.Add(27, "Unique")
        FlagNames.Add(28, "CanBeAttacked")
        FlagNames.Add(29, "DisableFalling")
        FlagNames.Add(30, "HasDamage")
        FlagNames.Add(31, "DisableStatelCollision")

        ' Nano flags are set depending on the bit that is to be set. This sets the names of
        ' the bits.
        NanoFlagNames.Add(0, "VisibleFlag")
        NanoFlagNames.Add(1, "ModifiedDescription")
        NanoFlagNames.Add(2, "ModifiedName")
        NanoFlagNames.Add(3, "CanBeTemplateItem")
        NanoFlagNames.Add(4, "TurnOnUse")
        NanoFlagNames.Add(5, "HasMultipleCount")
        NanoFlagNames.Add(6, "LockedFlag")
        NanoFlagNames.Add(7, "OpenFlag")
        NanoFlagNames.Add(8, "ItemSocialArmour")
        NanoFlagNames.Add(9, "NanoFlag_9")
        NanoFlagNames.Add(10, "NanoFlag_10")
        NanoFlagNames.Add(11, "NanoFlag_11")
        NanoFlagNames.Add(12, "NanoFlag_12")
        NanoFlagNames.Add(13, "NanoFlag_13")
        NanoFlagNames.Add(14, "CastOnSelf")
        NanoFlagNames.Add(15, "IsHostile")
        NanoFlagNames.Add(16, "IsBuff")
        NanoFlagNames.Add(17, "NanoFlag_17")
        NanoFlagNames.Add(18, "PlayshiftRequirements")
        NanoFlagNames.Add(19, "WantCollision")
        NanoFlagNames.Add(20, "NanoFlag_20")
        NanoFlagNames.Add(21, "NanoFlag_21")
        NanoFlagNames.Add(22, "NanoFlag_22")
        NanoFlagNames.Add(23, "CannotRefresh")
        NanoFlagNames.Add(24, "IllegalClan")
        NanoFlagNames.Add(25, "NanoFlag_25")
        NanoFlagNames.Add(26, "NanoFlag_26")
        NanoFlagNames.Add(27, "NanoFlag_27")
        NanoFlagNames.Add(28, "NanoFlag_28")
        NanoFlagNames.Add(29, "NanoFlag_29")
        NanoFlagNames.Add(30, "NanoFlag_30")
        NanoFlagNames.Add(31, "DisableStatelCollision")


        ' These flags can be set depending on the bit that is set. This set the names of those bits.
        ' Removed the Action Name Prefix but the description still state it.
        CanFlagNames.Add(0, "Carry")
        CanFlagNames.Add(1, "Sit")
        CanFlagNames.Add(2, "Wear")
        CanFlagNames.Add(3, "Use")
        CanFlagNames.Add(4, "ConfirmUse")
        CanFlagNames.Add(5, "Eat") 'ActionName prefix
        CanFlagNames.Add(6, "TutorChip") 'ActionName prefix
        CanFlagNames.Add(7, "TutorDevice") 'ActionName prefix
        CanFlagNames.Add(8, "BreakingAndEntering") 'ActionName prefix
        CanFlagNames.Add(9, "Stackable") 'ActionName prefix
        CanFlagNames.Add(10, "NoAmmoWeaponFlag")
        CanFlagNames.Add(11, "BurstWeaponFlag")
        CanFlagNames.Add(12, "FlingShotWeaponFlag")
        CanFlagNames.Add(13, "FullAutoWeaponFlag")
        CanFlagNames.Add(14, "AimedShotWeaponFlag")
        CanFlagNames.Add(15, "BowSpecialAttackWeaponFlag")
        CanFlagNames.Add(16, "ThrowAttackWeaponFlag")
        CanFlagNames.Add(17, "SneakAttackWeaponFlag")
        CanFlagNames.Add(18, "FastAttackWeaponFlag")
        CanFlagNames.Add(19, "DisarmTrapsFlag")
        CanFlagNames.Add(20, "AutoSelect")
        CanFlagNames.Add(21, "ApplyOnFriendly")
        CanFlagNames.Add(22, "ApplyOnHostile")
        CanFlagNames.Add(23, "ApplyOnSelf")
        CanFlagNames.Add(24, "CantSplit")
        CanFlagNames.Add(25, "BrawlSpecialAttackWeaponFlag")
        CanFlagNames.Add(26, "DimachSpecialAttackWeaponFlag")
        CanFlagNames.Add(27, "EnableHandAttractors")
        CanFlagNames.Add(28, "CanBeWornWithSocialArmor")
        CanFlagNames.Add(29, "CanParry/Riposte")
        CanFlagNames.Add(30, "CanBeParried/Riposted")
        CanFlagNames.Add(31, "ApplyOnFightingTarget")


        ' No entries for positions 16, 20 to 23, 25 and 27 to 31. In AttributeValue(224, ...) a
        ' set bit at one of those positions prints as Feature_ plus the position; for example, bit
        ' 16 gives Feature_16.
        FeatureNames.Add(0, "PVP")
        FeatureNames.Add(1, "Fighting")
        FeatureNames.Add(2, "Moving")
        FeatureNames.Add(3, "NoFalling")
        FeatureNames.Add(4, "ImplantAccess")
        FeatureNames.Add(5, "ChatDisabled")
        FeatureNames.Add(6, "SkillTimeDisabled")
        FeatureNames.Add(7, "ConcealmentActivated")
        FeatureNames.Add(8, "CannotCryForHelp")
        FeatureNames.Add(9, "VicinityInfoDisabled")
        FeatureNames.Add(10, "AttackDisabled")
        FeatureNames.Add(11, "OnGrid")
        FeatureNames.Add(12, "BankAccess")
        FeatureNames.Add(13, "Zoning")
        FeatureNames.Add(14, "CannotHelp")
        FeatureNames.Add(15, "CanWalkOnLand")
        FeatureNames.Add(17, "CanSwimInWater")
        FeatureNames.Add(18, "CanFlyInAir")
        FeatureNames.Add(19, "CantTerminate")
        FeatureNames.Add(24, "Anon")
        FeatureNames.Add(26, "PVPEnabled")

        ' Professions are simply numbers, this sets the name of the number (bit).
        ProfessionNames.Add(0, "Unknown")
        ProfessionNames.Add(1, "Soldier")
        ProfessionNames.Add(2, "Martial Artist")
        ProfessionNames.Add(3, "Engineer")
        ProfessionNames.Add(4, "Fixer")
        ProfessionNames.Add(5, "Agent")
        ProfessionNames.Add(6, "Adventurer")
        ProfessionNames.Add(7, "Trader")
        ProfessionNames.Add(8, "Bureaucrat")
        ProfessionNames.Add(9, "Enforcer")
        ProfessionNames.Add(10, "Doctor")
        ProfessionNames.Add(11, "Nano-Technician")
        ProfessionNames.Add(12, "Meta-Physicist")
        ProfessionNames.Add(13, "Monster")
        ProfessionNames.Add(14, "Keeper")
        ProfessionNames.Add(15, "Shade")

        ' Breeds are simply numbers, this sets the name of the number (bit).
        BreedNames.Add(0, "Nothing")
        BreedNames.Add(1, "Solitus")
        BreedNames.Add(2, "Opifex")
        BreedNames.Add(3, "Nanomage")
        BreedNames.Add(4, "Atrox")
        BreedNames.Add(5, "Special") ' NPC's with Special set to true
        BreedNames.Add(6, "Monster")
        BreedNames.Add(7, "Human monster")

        ' Genders are simply numbers, this sets the name of the number (bit).
        GenderNames.Add(0, "NONE")
        GenderNames.Add(1, "Uni")
        GenderNames.Add(2, "Male")
        GenderNames.Add(3, "Female")


        ' Sides. These are set IF the item in question is worn by someone, or wielded by
        '  someone, but requires that side bit to be set or it CANNOT be used.
        SideNames.Add(0, "Neutral")
        SideNames.Add(1, "Clan")
        SideNames.Add(2, "Omni")
        SideNames.Add(3, "Monster")
        SideNames.Add(4, "Advisor")
        SideNames.Add(5, "Guardian")
        SideNames.Add(6, "Gm")
        SideNames.Add(7, "Mixed")

        ' Keys 1 to 12. There is no entry for 0.
        StatusNames.Add(1, "Dreaded")
        StatusNames.Add(2, "Hated")
        StatusNames.Add(3, "Enemy")
        StatusNames.Add(4, "Wanted")
        StatusNames.Add(5, "Disliked")
        StatusNames.Add(6, "Indifferent")
        StatusNames.Add(7, "Neutral")
        StatusNames.Add(8, "Liked")
        StatusNames.Add(9, "Ally")
        StatusNames.Add(10, "Friend")
        StatusNames.Add(11, "Close friend")
        StatusNames.Add(12, "Family")

        ' Keys 1 to 36. There is no entry for 0.
        Status2Names.Add(1, "Luminous")
        Status2Names.Add(2, "Splendent")
        Status2Names.Add(3, "Metoric")
        Status2Names.Add(4, "Balanced")
        Status2Names.Add(5, "Casual")
        Status2Names.Add(6, "Uncertain")
        Status2Names.Add(7, "Dusky")
        Status2Names.Add(8, "Gloomy")
        Status2Names.Add(9, "Nocturnal")
        Status2Names.Add(10, "Radient")
        Status2Names.Add(11, "Splendid")
        Status2Names.Add(12, "Blazing")
        Status2Names.Add(13, "Unsettled")
        Status2Names.Add(14, "Undetermined")
        Status2Names.Add(15, "Undecided")
        Status2Names.Add(16, "Benighted")
        Status2Names.Add(17, "Noctivagant")
        Status2Names.Add(18, "Noctivagous")
        Status2Names.Add(19, "Cloudless")
        Status2Names.Add(20, "Loustrous")
        Status2Names.Add(21, "Shiny")
        Status2Names.Add(22, "Doubtful")
        Status2Names.Add(23, "Dubious")
        Status2Names.Add(24, "Undefinable")
        Status2Names.Add(25, "Shady")
        Status2Names.Add(26, "Adumbrated")
        Status2Names.Add(27, "Darkened")
        Status2Names.Add(28, "Vivid")
        Status2Names.Add(29, "Bright")
        Status2Names.Add(30, "Scintillant")
        Status2Names.Add(31, "Vague")
        Status2Names.Add(32, "Indeterminated")
        Status2Names.Add(33, "Ambiguous")
        Status2Names.Add(34, "Murky")
        Status2Names.Add(35, "Dark")
        Status2Names.Add(36, "Black")

        ' These lines just set the name for the given target number.
        TargetNames.Add(1, "Self")
        TargetNames.Add(2, "Wearer")
        TargetNames.Add(3, "Target")
        TargetNames.Add(14, "FightingTarget") '(Melee target?)
        TargetNames.Add(23, "SelectedTarget") 'aka vicinity target

        ' These lines just set the name for the given 'On' number.
        OnNames.Add(0, "OnUse")
        OnNames.Add(2, "OnWield")
        OnNames.Add(3, "OnTargetInVicinity")
        OnNames.Add(4, "OnUseItemOn")
        OnNames.Add(5, "OnHit")
        OnNames.Add(7, "OnCreate")
        OnNames.Add(10, "OnActivate")
        OnNames.Add(14, "OnWear")
        OnNames.Add(16, "OnEnter")
        OnNames.Add(18, "OnOpen")
        OnNames.Add(20, "OnNanoTerminate")
        OnNames.Add(24, "OnFriendlyInVicinity")
        OnNames.Add(25, "OnEnemyInVicinity") '(from playfield analysis)
        OnNames.Add(26, "PersonalModifier")
        OnNames.Add(27, "OnFailure") '(from playfield analysis)
        OnNames.Add(37, "OnTrade")

        ' Action names.
        ' The Action name is a value that is used by actions.
        ActionNames.Add(0, "Any")
        ActionNames.Add(1, "Get")
        ActionNames.Add(2, "Drop")
        ActionNames.Add(3, "ToUse")
        ActionNames.Add(4, "Repair")
        ActionNames.Add(5, "UseItemOnItem")
        ActionNames.Add(6, "ToWear")
        ActionNames.Add(7, "ToRemove")
        ActionNames.Add(8, "ToWield")
        ActionNames.Add(9, "ToUnWield")
        ActionNames.Add(10, "Split")
        ActionNames.Add(11, "Attack")
        ActionNames.Add(12, "AMS")
        ActionNames.Add(13, "DMS")
        ActionNames.Add(14, "DoubleAttack")
        ActionNames.Add(15, "Idle")
        ActionNames.Add(16, "CombatIdle")
        ActionNames.Add(17, "Walk")
        ActionNames.Add(18, "Run")
        ActionNames.Add(19, "Sneak")
        ActionNames.Add(20, "Crawl")
        ActionNames.Add(21, "AimedShot")
        ActionNames.Add(22, "Burst")
        ActionNames.Add(23, "FullAuto")
        ActionNames.Add(24, "LeftAttack")
        ActionNames.Add(25, "FastAttack")
        ActionNames.Add(26, "CombatIdleStart")
        ActionNames.Add(27, "CombatIdleEnd")
        ActionNames.Add(28, "FlingShot")
        ActionNames.Add(29, "SneakAttack")
        ActionNames.Add(30, "Die")
        ActionNames.Add(31, "Impact")
        ActionNames.Add(32, "UseItemOnCharacter")
        ActionNames.Add(33, "LeftFoot1")
        ActionNames.Add(34, "RightFoot1")
        ActionNames.Add(100, "Open")
        ActionNames.Add(102, "Close")
        ActionNames.Add(111, "ToTriggerTargetInVicinity")
        ActionNames.Add(136, "PlayshiftRequirements")

        ' The iOp function has a number, this sets the name of the function for that number.
        OperatorNames.Add(0, "Equal To")
        OperatorNames.Add(1, "Less Than")
        OperatorNames.Add(2, "Greater Than")
        OperatorNames.Add(3, "Or")
        OperatorNames.Add(4, "And")
        OperatorNames.Add(5, "Time_Less")
        OperatorNames.Add(6, "Time_Larger")
        OperatorNames.Add(7, "Item_Has")
        OperatorNames.Add(8, "Item_HasNot")
        OperatorNames.Add(9, "ID")
        OperatorNames.Add(10, "TargetID")
        OperatorNames.Add(11, "TargetSignal")
        OperatorNames.Add(12, "TargetStat")
        OperatorNames.Add(13, "Primary_Item")
        OperatorNames.Add(14, "Secondary_Item")
        OperatorNames.Add(15, "Area") 'Area: aka room (instance id of room)
        OperatorNames.Add(16, "User")
        OperatorNames.Add(17, "ItemAnim")
        OperatorNames.Add(18, "Target")
        OperatorNames.Add(19, "Self")
        OperatorNames.Add(20, "Signal")
        OperatorNames.Add(21, "OnSecondaryItem") 'sets the secondary item to the item that has its Use function executed
        OperatorNames.Add(22, "Is Set")
        OperatorNames.Add(23, "BitOr")
        OperatorNames.Add(24, "Not Equal To")
        OperatorNames.Add(25, "Illegal") 'We shouldn't ever see this one. Illegal values are meant to be ignored.
        OperatorNames.Add(26, "User") 'i suspect it returns the primary item (com from a teacher CHIP)
        OperatorNames.Add(27, "OnValidTarget")
        OperatorNames.Add(28, "OnInvalidTarget")
        OperatorNames.Add(29, "OnValidUser") 'sets user to the item holder
        OperatorNames.Add(30, "OnInvalidUser") 'sets user to the item holder
        OperatorNames.Add(31, "HasWornItem")
        OperatorNames.Add(32, "HasNotWornItem")
        OperatorNames.Add(33, "HasWieldedItem")
        OperatorNames.Add(34, "HasNotWieldedItem")
        OperatorNames.Add(35, "HasFormula")
        OperatorNames.Add(36, "HasNotFormula")
        OperatorNames.Add(37, "OnGeneralBeholder")
        OperatorNames.Add(38, "IsValid")
        OperatorNames.Add(39, "IsInvalid")
        OperatorNames.Add(40, "IsAlive")
        OperatorNames.Add(41, "IsWithinVicinity")
        OperatorNames.Add(42, "Not")
        OperatorNames.Add(43, "IsWithinWeaponRange")
        ' The trailing space is part of the stored text and is returned by OpName as is.
        OperatorNames.Add(44, "IsNPC ")
        OperatorNames.Add(45, "IsFighting")
        OperatorNames.Add(46, "IsAttacked")
        OperatorNames.Add(47, "IsAnyoneLooking") 'aka "Is anyone not stealthed/invisible"
        OperatorNames.Add(48, "IsFoe")
        OperatorNames.Add(49, "IsInDungeon")
        OperatorNames.Add(50, "IsSameAs")
        OperatorNames.Add(51, "DistanceTo")
        OperatorNames.Add(52, "IsInNoFightingArea")
        OperatorNames.Add(53, "Template_Compare")
        OperatorNames.Add(54, "Min_Max_Level_Compare") 'checks a char has the level requirements to wear or wield an item
        OperatorNames.Add(55, "Area_XMinMax")
        OperatorNames.Add(56, "Area_ZMinMax")
        OperatorNames.Add(57, "MonsterTemplate")
        OperatorNames.Add(58, "HasMaster")
        OperatorNames.Add(59, "CanExecuteFormulaOnTarget")
        OperatorNames.Add(60, "Area_TargetInVicinity")
        OperatorNames.Add(61, "IsUnderHeavyAttack")
        OperatorNames.Add(62, "IsLocationOk")
        OperatorNames.Add(63, "IsNotTooHighLevel")
        OperatorNames.Add(64, "HasChangedRoomWhileFighting")
        OperatorNames.Add(65, "KullNumberOf") 'this looks like cull to me
        OperatorNames.Add(66, "Pets Test") 'not recognised by game (Might be replced by the PetCounter in VF)
        OperatorNames.Add(67, "NumberOfItems")
        OperatorNames.Add(68, "PrimaryTemplate") 'primary item template??
        OperatorNames.Add(69, "IsTeleporting") 'returns true if target is teleporting now - playfield analysis
        OperatorNames.Add(70, "IsFlying") 'returns true if target is flying - playfield analysis
        OperatorNames.Add(71, "ScanForStat") 'synac condition, playfield analysis
        OperatorNames.Add(72, "HasMeOnPetlist")
        OperatorNames.Add(73, "TrickleDownLarger") '(from playfield analysis)
        OperatorNames.Add(74, "TrickleDownLess") '(from playfield analysis)
        OperatorNames.Add(75, "IsPetOverequipped") '(from playfield analysis)
        OperatorNames.Add(100, "Caster")

        ' This directly corresponds to the value in the ini data. No special conversion is needed.
        '  Given the iActionGroup.
        OperatorNames.Add(999, "Not Set")

        ' These lines just set the name for the given function number.
        FunctionNames.Add(53002, "Hit")
        FunctionNames.Add(53003, "AnimEffect")
        FunctionNames.Add(53004, "Mesh")
        FunctionNames.Add(53005, "Creation")
        FunctionNames.Add(53006, "Poison")
        FunctionNames.Add(53007, "Radius")
        FunctionNames.Add(53008, "Remove")
        FunctionNames.Add(53009, "TextEffect")
        FunctionNames.Add(53010, "VisualEffect")
        FunctionNames.Add(53011, "AudioEffect")
        FunctionNames.Add(53012, "Skill")
        FunctionNames.Add(53013, "PoisonRemove")
        FunctionNames.Add(53014, "TimedEffect")
        FunctionNames.Add(53015, "Criteria")
        FunctionNames.Add(53016, "Teleport")
        FunctionNames.Add(53017, "PlayMusic")
        FunctionNames.Add(53018, "StopMusic")
        FunctionNames.Add(53019, "UploadNano")
        FunctionNames.Add(53023, "CatMesh")
        FunctionNames.Add(53024, "Expression")
        FunctionNames.Add(53025, "Anim")
        FunctionNames.Add(53026, "Set")
        FunctionNames.Add(53027, "CreateStat") 'used for quest and custom stats
        FunctionNames.Add(53028, "AddSkill")
        FunctionNames.Add(53029, "AddDifficulty")
        FunctionNames.Add(53030, "GfxEffect")
        FunctionNames.Add(53031, "ItemAnimEffect")
        FunctionNames.Add(53032, "SaveChar")
        FunctionNames.Add(53033, "LockSkill")
        FunctionNames.Add(53034, "DirectItemAnimEffect") '(playfield analysis)
        FunctionNames.Add(53035, "HeadMesh")
        FunctionNames.Add(53036, "HairMesh")
        FunctionNames.Add(53037, "BackMesh")
        FunctionNames.Add(53038, "ShoulderMesh")
        FunctionNames.Add(53039, "Texture")
        FunctionNames.Add(53040, "StartEffect")
        FunctionNames.Add(53041, "EndEffect")
        FunctionNames.Add(53042, "WeaponEffectColor") '(playfield analysis)
        FunctionNames.Add(53043, "AddShopItem")
        FunctionNames.Add(53044, "StaticText") 'npccreate function
        FunctionNames.Add(53045, "Modify")
        FunctionNames.Add(53047, "AnimAction")
        FunctionNames.Add(53048, "Name") 'NPCCreate function
        FunctionNames.Add(53049, "SpawnMonster")
        FunctionNames.Add(53050, "RemoveBuffs")
        FunctionNames.Add(53051, "CastNano")
        FunctionNames.Add(53052, "StrTexture")
        FunctionNames.Add(53053, "StrMesh")
        FunctionNames.Add(53054, "ChangeBodyMesh")
        FunctionNames.Add(53055, "AttractorMesh")
        FunctionNames.Add(53056, "Waypoint")
        FunctionNames.Add(53057, "HeadText")
        FunctionNames.Add(53058, "SetState")
        FunctionNames.Add(53059, "LineTeleport")
        FunctionNames.Add(53060, "MonsterShape")
        FunctionNames.Add(53061, "AddACGShopItem")
        FunctionNames.Add(53062, "NPCSelectTarget")
        FunctionNames.Add(53063, "SpawnMonsterACG")
        FunctionNames.Add(53064, "SpawnItemACG")
        FunctionNames.Add(53065, "AttractorEffect")
        FunctionNames.Add(53066, "TeamCastNano")
        FunctionNames.Add(53067, "ChangeActionRestriction")
        FunctionNames.Add(53068, "RestrictAction")
        FunctionNames.Add(53069, "NextHead")
        FunctionNames.Add(53070, "PrevHead")
        FunctionNames.Add(53073, "AreaHit")
        FunctionNames.Add(53074, "MakeVendorShop")
        FunctionNames.Add(53077, "NPCFightSelected")
        FunctionNames.Add(53078, "NPCSocialAnim")
        FunctionNames.Add(53079, "ChangeEffect")
        FunctionNames.Add(53080, "NPCTurnToTarget")
        FunctionNames.Add(53081, "NPCHatelistTarget")
        ' Keys 53082 and 53083 carry the same name. This is allowed because only keys must be
        ' unique, but the name alone does not show which number produced it.
        FunctionNames.Add(53082, "TeleportProxy") 'no params, no subs
        FunctionNames.Add(53083, "TeleportProxy") 'no params, no subs
        FunctionNames.Add(53086, "RefreshModel")
        FunctionNames.Add(53087, "AreaCastNano")
        FunctionNames.Add(53089, "CastStunNano")
        FunctionNames.Add(53090, "NPCGetTargetHatelist")
        FunctionNames.Add(53091, "NPCSetMaster")
        FunctionNames.Add(53092, "OpenBank")
        FunctionNames.Add(53095, "NPCFollowSelected")
        FunctionNames.Add(53096, "NPCMoveForward")
        FunctionNames.Add(53097, "NPCSendPlaySync")
        FunctionNames.Add(53098, "NPCTryGroupForm")
        FunctionNames.Add(53100, "EquipMonsterWeapon")
        FunctionNames.Add(53102, "NPCApplyNanoFormula")
        FunctionNames.Add(53103, "NPCSendCommand")
        FunctionNames.Add(53104, "NPCSayRubotSpeech")
        FunctionNames.Add(53105, "RemoveNanoEffects")
        FunctionNames.Add(53107, "NPCPushScript")
        FunctionNames.Add(53108, "NPCPopScript")
        FunctionNames.Add(53109, "EnterApartment")
        FunctionNames.Add(53110, "ChangeVariable")
        FunctionNames.Add(53113, "NPCStartSurrender")
        FunctionNames.Add(53114, "NPCStopSurrender")
        FunctionNames.Add(53115, "InputBox")
        FunctionNames.Add(53116, "NPCStopMoving")
        FunctionNames.Add(53117, "TauntNPC")
        FunctionNames.Add(53118, "Pacify")
        FunctionNames.Add(53119, "NPCClearSignal")
        FunctionNames.Add(53120, "NPCCallForHelp")
        FunctionNames.Add(53121, "Fear")
        FunctionNames.Add(53124, "RndSpawnItemACG")
        FunctionNames.Add(53125, "RndSpawnMonsterACG")
        FunctionNames.Add(53126, "NPCWipeHatelist")
        FunctionNames.Add(53127, "CharmNPC")
        FunctionNames.Add(53128, "Daze")
        FunctionNames.Add(53129, "NPCCreatePet")
        FunctionNames.Add(53130, "DestroyItem")
        FunctionNames.Add(53131, "NPCKillTarget")
        FunctionNames.Add(53132, "GenerateName")
        FunctionNames.Add(53133, "SetGovernmentType") 'deemed not used. viral playfields analysis.
        FunctionNames.Add(53134, "Text")
        FunctionNames.Add(53137, "CreateApartment")
        FunctionNames.Add(53138, "CanFly")
        FunctionNames.Add(53139, "SetFlag")
        FunctionNames.Add(53140, "ClearFlag")
        FunctionNames.Add(53141, "ToggleFlag")
        FunctionNames.Add(53143, "NPCTeleportToSpawnPoint")
        FunctionNames.Add(53144, "GoToLastSavePoint")
        FunctionNames.Add(53145, "NPCFakeAttackOnTarget") 'big-whoop function - originally it was used in some tower timer stuff - now used in random spells -> ignore for now (most of these messy ancient functions are ignored in VF).... included here mostly for translation reasons
        FunctionNames.Add(53146, "NPCEnableDieOfBoredom")
        FunctionNames.Add(53147, "NPCHatelistTargetAggroers")
        FunctionNames.Add(53148, "NPCDisableMovement")
        FunctionNames.Add(53149, "AreaTrigger") 'another suspicious big-whoop function in npc scripts - same type as NPCFakeAttackOnTarget
        FunctionNames.Add(53154, "SummonPlayer")
        FunctionNames.Add(53155, "SummonTeamMates")
        FunctionNames.Add(53159, "RemoteAreaTrigger")
        FunctionNames.Add(53160, "Clone")
        FunctionNames.Add(53161, "NPCCloneTarget")
        FunctionNames.Add(53162, "ModifyResistance")
        FunctionNames.Add(53163, "NPCSummonEnemy")
        FunctionNames.Add(53167, "SpawnPetACG")
        FunctionNames.Add(53168, "OpenNPCDialog")
        FunctionNames.Add(53169, "CloseNPCDialog")
        FunctionNames.Add(53170, "NPCEnableGroundToAirCombat")
        FunctionNames.Add(53171, "NPCSetStuckDetectScheme")
        FunctionNames.Add(53172, "NPCEnablePvpRules")
        FunctionNames.Add(53174, "RemoveTrigger")
        FunctionNames.Add(53175, "UniversalAdvantage")
        FunctionNames.Add(53177, "ReduceDuration")
        FunctionNames.Add(53179, "NPCToggleFightModeRegenRate")
        FunctionNames.Add(53181, "SummonPets")
        FunctionNames.Add(53183, "NPCToggleFov")
        ' Entries need not be in numeric order: 53182 follows 53183 here, and Hashtable lookup
        ' ignores insertion order.
        FunctionNames.Add(53182, "AddAction") 'resistance to getting roots, snares, slows etc
        FunctionNames.Add(53184, "ModifyPercentage")
        FunctionNames.Add(53185, "DrainHit")
        FunctionNames.Add(53187, "LockPerk")
        FunctionNames.Add(53190, "NPCSetSneakMode")
        FunctionNames.Add(53191, "NPCMovementAction")
        FunctionNames.Add(53194, "NPCUseSpecialAttackItem")
        FunctionNames.Add(53195, "NPCFreezeHatelist")
        FunctionNames.Add(53196, "SpecialHit")
        FunctionNames.Add(53197, "NPCSetConfigStats")
        FunctionNames.Add(53198, "NPCSetMoveToTarget")
        FunctionNames.Add(53199, "NPCSetWanderingMode")
        FunctionNames.Add(53203, "NPCUniquePlayersInHatelist")
        FunctionNames.Add(53208, "SetAnchor")
        FunctionNames.Add(53209, "RecallToAnchor") 'Anchor_Go script function. Recall i-o fireworks item
        FunctionNames.Add(53210, "Talk") 'npc chat bubble with arrow pointing at head
        FunctionNames.Add(53211, "SetScriptConfig") 'npc script function
        FunctionNames.Add(53213, "ControlHate") 'transaction
        FunctionNames.Add(53214, "NPCSendPetStatus")

        ' The are the names of the different attributes.
        ' Each of these, will be a treenode beginning with Attr_ and followed with the value as text.
        AttributeNames.Add(0, "Flags")
        AttributeNames.Add(1, "MaxHealth")
        AttributeNames.Add(2, "Mass")
        AttributeNames.Add(3, "AttackSpeed")
        AttributeNames.Add(4, "Breed")
        AttributeNames.Add(5, "Clan")
        AttributeNames.Add(6, "Team")
        AttributeNames.Add(7, "State")
        AttributeNames.Add(8, "TimeExist")
        AttributeNames.Add(9, "MapFlags")
        AttributeNames.Add(10, "ProfessionLevel")
        AttributeNames.Add(11, "PreviousHealth")
        AttributeNames.Add(12, "Mesh")
        AttributeNames.Add(13, "Anim")
        AttributeNames.Add(14, "Name")
        AttributeNames.Add(15, "Info")
        AttributeNames.Add(16, "Strength")
        AttributeNames.Add(17, "Agility")
        AttributeNames.Add(18, "Stamina")
        AttributeNames.Add(19, "Intelligence")
        AttributeNames.Add(20, "Sense")
        AttributeNames.Add(21, "Psychic")
        AttributeNames.Add(22, "AMS")
        AttributeNames.Add(23, "StaticInstance")
        AttributeNames.Add(24, "MaxMass")
        AttributeNames.Add(25, "StaticType")
        AttributeNames.Add(26, "Energy")
        AttributeNames.Add(27, "Health")
        AttributeNames.Add(28, "Height")
        AttributeNames.Add(29, "DMS")
        AttributeNames.Add(30, "Can")
        AttributeNames.Add(31, "Face")
        AttributeNames.Add(32, "HairMesh")
        AttributeNames.Add(33, "Side")
        AttributeNames.Add(34, "DeadTimer")
        AttributeNames.Add(35, "AccessCount")
        AttributeNames.Add(36, "AttackCount")
        AttributeNames.Add(37, "TitleLevel")
        AttributeNames.Add(38, "BackMesh")
        AttributeNames.Add(39, "ShoulderMesh")
        AttributeNames.Add(41, "FabricType")
        AttributeNames.Add(42, "CATMesh")
        AttributeNames.Add(43, "ParentType")
        AttributeNames.Add(44, "ParentInstance")
        AttributeNames.Add(45, "BeltSlots")
        AttributeNames.Add(46, "BandolierSlots")
        AttributeNames.Add(47, "Fatness")
        AttributeNames.Add(48, "ClanLevel")
        AttributeNames.Add(49, "InsuranceTime")
        AttributeNames.Add(51, "AggDef")
        AttributeNames.Add(52, "XP")
        AttributeNames.Add(53, "IP")
        ' AttributeName shortens this name and the entries for 62 and 75, but AttributeNums is
        ' built from the stored text. So AttributeNum("Level/NCUCost") gives 54, while
        ' AttributeNum("Level") gives -1.
        AttributeNames.Add(54, "Level/NCUCost")
        AttributeNames.Add(55, "InventoryId")
        AttributeNames.Add(56, "TimeSinceCreation")
        AttributeNames.Add(57, "LastXP")
        AttributeNames.Add(58, "Age")
        AttributeNames.Add(59, "Sex")
        AttributeNames.Add(60, "Profession")
        AttributeNames.Add(61, "Cash")
        AttributeNames.Add(62, "Alignment/ClanTokens")
        AttributeNames.Add(63, "Attitude")
        AttributeNames.Add(64, "HeadMesh")
        AttributeNames.Add(65, "HairTexture")
        AttributeNames.Add(67, "HairColourRGB")
        AttributeNames.Add(68, "NumConstructedQuest")
        AttributeNames.Add(69, "MaxConstructedQuest")
        AttributeNames.Add(70, "SpeedPenalty")
        AttributeNames.Add(72, "ItemType")
        AttributeNames.Add(73, "RepairDifficulty")
        AttributeNames.Add(74, "Value")
        AttributeNames.Add(75, "Strain/OmniTokens")
        AttributeNames.Add(76, "EquipmentPage")
        AttributeNames.Add(77, "RepairSkill")
        AttributeNames.Add(78, "CurrentMass")
        AttributeNames.Add(79, "Icon")
        AttributeNames.Add(80, "PrimaryItemType")
        AttributeNames.Add(81, "PrimaryItemInstance")
        AttributeNames.Add(82, "SecondaryItemType")
        AttributeNames.Add(83, "SecondaryItemInstance")
        AttributeNames.Add(84, "UserType")
        AttributeNames.Add(85, "UserInstance")
        AttributeNames.Add(86, "AreaType")
        AttributeNames.Add(87, "AreaInstance")
        AttributeNames.Add(88, "DefaultPos")
        AttributeNames.Add(89, "Race")
        AttributeNames.Add(90, "ProjectileAC")
        AttributeNames.Add(91, "MeleeAC")
        AttributeNames.Add(92, "EnergyAC")
        AttributeNames.Add(93, "ChemicalAC")
        AttributeNames.Add(94, "RadiationAC")
        AttributeNames.Add(95, "ColdAC")
        AttributeNames.Add(96, "PoisonAC")
        AttributeNames.Add(97, "FireAC")
        AttributeNames.Add(98, "StateAction")
        AttributeNames.Add(99, "ItemAnim")
        AttributeNames.Add(100, "MartialArts")
        AttributeNames.Add(101, "MultiMelee")
        AttributeNames.Add(102, "1hBlunt")
        AttributeNames.Add(103, "1hEdged")
        AttributeNames.Add(104, "MeleeEnergy")
        AttributeNames.Add(105, "2hEdged")
        AttributeNames.Add(106, "Piercing")
        AttributeNames.Add(107, "2hBlunt")
        AttributeNames.Add(108, "SharpObject")
        AttributeNames.Add(109, "Grenade")
        AttributeNames.Add(110, "HeavyWeapons")
        AttributeNames.Add(111, "Bow")
        AttributeNames.Add(112, "Pistol")
        AttributeNames.Add(113, "Rifle")
        AttributeNames.Add(114, "MG/SMG")
        AttributeNames.Add(115, "Shotgun")
        AttributeNames.Add(116, "AssaultRifle")
        AttributeNames.Add(117, "VehicleWater")
        AttributeNames.Add(118, "MeleeInit.")
        AttributeNames.Add(119, "RangedInit.")
        AttributeNames.Add(120, "PhysicalInit.")
        AttributeNames.Add(121, "BowSpecialAttack")
        AttributeNames.Add(122, "SensoryImprovement")
        AttributeNames.Add(123, "FirstAid")
        AttributeNames.Add(124, "Treatment")
        AttributeNames.Add(125, "MechanicalEngineering")
        AttributeNames.Add(126, "ElectricalEngineering")
        AttributeNames.Add(127, "MaterialMetamorphosis")
        AttributeNames.Add(128, "BiologicalMetamorphosis")
        AttributeNames.Add(129, "PsychologicalModification")
        AttributeNames.Add(130, "MaterialCreation")
        AttributeNames.Add(131, "SpaceTime")
        AttributeNames.Add(132, "NanoPool")
        AttributeNames.Add(133, "RangedEnergy")
        AttributeNames.Add(134, "MultiRanged")
        AttributeNames.Add(135, "TrapDisarm")
        AttributeNames.Add(136, "Perception")
        AttributeNames.Add(137, "Adventuring")
        AttributeNames.Add(138, "Swimming")
        AttributeNames.Add(139, "VehicleAir")
        AttributeNames.Add(140, "MapNavigation")
        AttributeNames.Add(141, "Tutoring")
        AttributeNames.Add(142, "Brawl")
        AttributeNames.Add(143, "Riposte")
        AttributeNames.Add(144, "Dimach")
        AttributeNames.Add(145, "Parry")
        AttributeNames.Add(146, "SneakAttack")
        AttributeNames.Add(147, "FastAttack")
        AttributeNames.Add(148, "Burst")
        AttributeNames.Add(149, "NanoC.Init")
        AttributeNames.Add(150, "FlingShot")
        AttributeNames.Add(151, "AimedShot")
        AttributeNames.Add(152, "BodyDevelopment")
        AttributeNames.Add(153, "DuckExp")
        AttributeNames.Add(154, "DodgeRanged")
        AttributeNames.Add(155, "EvadeClsC")
        AttributeNames.Add(156, "RunSpeed")
        AttributeNames.Add(157, "QuantumFT")
        AttributeNames.Add(158, "WeaponSmithing")
        AttributeNames.Add(159, "Pharmaceuticals")
        AttributeNames.Add(160, "NanoProgramming")
        AttributeNames.Add(161, "ComputerLiteracy")
        AttributeNames.Add(162, "Psychology")
        AttributeNames.Add(163, "Chemistry")
        AttributeNames.Add(164, "Concealment")
        AttributeNames.Add(165, "BreakingEntry")
        AttributeNames.Add(166, "VehicleGround")
        AttributeNames.Add(167, "FullAuto")
        AttributeNames.Add(168, "NanoResist")
        AttributeNames.Add(170, "HealthChangeBest")
        AttributeNames.Add(171, "HealthChangeWorst")
        AttributeNames.Add(172, "HealthChange")
        AttributeNames.Add(177, "MoreFlags")
        AttributeNames.Add(180, "CurrentNCU")
        AttributeNames.Add(181, "MaxNCU")
        AttributeNames.Add(182, "Specialization")
        AttributeNames.Add(183, "EffectIcon")
        AttributeNames.Add(184, "BuildingType")
        AttributeNames.Add(185, "BuildingInstance")
        AttributeNames.Add(186, "CardOwnerType")
        ' The trailing spaces are part of the key used by AttributeNums. AttributeNum finds
        ' attribute 187 only when the caller passes the name with those spaces.
        AttributeNames.Add(187, "CardOwnerInstance  ")
        AttributeNames.Add(188, "BuildingComplexInst")
        AttributeNames.Add(189, "ExitInstance")
        AttributeNames.Add(190, "NextDoorInBuilding")
        AttributeNames.Add(191, "LastConcretePlayfieldInstance")
        AttributeNames.Add(192, "ExtenalPlayfieldInstance")
        AttributeNames.Add(193, "ExtenalDoorInstance")
        AttributeNames.Add(194, "InPlay")
        AttributeNames.Add(195, "AccessKey")
        AttributeNames.Add(196, "ConflictReputation")
        AttributeNames.Add(197, "OrientationMode")
        AttributeNames.Add(198, "SessionTime")
        AttributeNames.Add(199, "RP")
        AttributeNames.Add(200, "Conformity")
        AttributeNames.Add(201, "Aggressiveness")
        AttributeNames.Add(202, "Stability")
        AttributeNames.Add(203, "Extroverty")
        AttributeNames.Add(204, "Taunt")
        AttributeNames.Add(205, "ReflectProjectileAC")
        AttributeNames.Add(206, "ReflectMeleeAC")
        AttributeNames.Add(207, "ReflectEnergyAC")
        AttributeNames.Add(208, "ReflectChemicalAC")
        AttributeNames.Add(209, "WeaponMesh")
        AttributeNames.Add(210, "RechargeDelay")
        AttributeNames.Add(211, "EquipDelay")
        AttributeNames.Add(212, "MaxEnergy")
        AttributeNames.Add(213, "TeamSide")
        AttributeNames.Add(214, "CurrentNano")
        AttributeNames.Add(215, "GmLevel")
        AttributeNames.Add(216, "ReflectRadiationAC")
        AttributeNames.Add(217, "ReflectColdAC")
        AttributeNames.Add(218, "ReflectNanoAC")
        AttributeNames.Add(219, "ReflectFireAC")
        AttributeNames.Add(220, "CurrBodyLocation")
        AttributeNames.Add(221, "MaxNanoEnergy")
        AttributeNames.Add(222, "AccumulatedDamage")
        AttributeNames.Add(223, "CanChangeClothes")
        AttributeNames.Add(224, "Features")
        AttributeNames.Add(225, "ReflectPoisonAC")
        AttributeNames.Add(226, "ShieldProjectileAC")
        AttributeNames.Add(227, "ShieldMeleeAC")
        AttributeNames.Add(228, "ShieldEnergyAC")
        AttributeNames.Add(229, "ShieldChemicalAC")
        AttributeNames.Add(230, "ShieldRadiationAC")
        AttributeNames.Add(231, "ShieldColdAC")
        AttributeNames.Add(232, "ShieldNanoAC")
        AttributeNames.Add(233, "ShieldFireAC")
        AttributeNames.Add(234, "ShieldPoisonAC")
        AttributeNames.Add(235, "BerserkMode")
        AttributeNames.Add(236, "InsurancePercentage")
        AttributeNames.Add(237, "ChangeSideCount")
        AttributeNames.Add(238, "AbsorbProjectileAC")
        AttributeNames.Add(239, "AbsorbMeleeAC")
        AttributeNames.Add(240, "AbsorbEnergyAC")
        AttributeNames.Add(241, "AbsorbChemicalAC")
        AttributeNames.Add(242, "AbsorbRadiationAC")
        AttributeNames.Add(243, "AbsorbColdAC")
        AttributeNames.Add(244, "AbsorbFireAC")
        AttributeNames.Add(245, "AbsorbPoisonAC")
        AttributeNames.Add(246, "AbsorbNanoAC")
        AttributeNames.Add(247, "TemporarySkillReduction")
        AttributeNames.Add(248, "BirthDate")
        AttributeNames.Add(249, "LastSaved")
        AttributeNames.Add(250, "SoundVolume")
        AttributeNames.Add(251, "Pets")
        AttributeNames.Add(252, "MetersWalked")
        AttributeNames.Add(253, "QuestLevelsSolved")
        AttributeNames.Add(254, "MonsterLevelsKilled")
        AttributeNames.Add(255, "PvPLevelsKilled")
        ' Two numbers share the name MissionBits, so AttributeNums can hold only one of them.
        ' Which one depends on the Hashtable's enumeration order in the loop at the end of New.
        AttributeNames.Add(256, "MissionBits") '256 or 257 is the same, they just brag on different sides
        AttributeNames.Add(257, "MissionBits") ' brag about the same mission
        AttributeNames.Add(260, "ClanHierarchy")
        AttributeNames.Add(261, "QuestStat")
        AttributeNames.Add(262, "ClientActivated")
        AttributeNames.Add(263, "Brawl1Weapon")
        AttributeNames.Add(264, "Brawl2Weapon")
        AttributeNames.Add(265, "DimachWeapon")
        AttributeNames.Add(266, "MartialArtsWeapon")
        AttributeNames.Add(267, "RiposteWeapon")
        AttributeNames.Add(268, "LiquidType")
        AttributeNames.Add(269, "GatherSound")
        AttributeNames.Add(270, "CastSound")
        AttributeNames.Add(271, "TravelSound")
        AttributeNames.Add(272, "HitSound")
        AttributeNames.Add(273, "SecondaryItemTemplate")
        AttributeNames.Add(274, "EquippedWeapons")
        AttributeNames.Add(275, "XPKillRange")
        AttributeNames.Add(276, "AddAllOff")
        AttributeNames.Add(277, "AddAllDef")
        AttributeNames.Add(278, "ProjectileDamageModifier")
        AttributeNames.Add(279, "MeleeDamageModifier")
        AttributeNames.Add(280, "EnergyDamageModifier")
        AttributeNames.Add(281, "ChemicalDamageModifier")
        AttributeNames.Add(282, "RadiationDamageModifier")
        AttributeNames.Add(283, "ItemHateValue")
        AttributeNames.Add(284, "CriticalBonus")
        AttributeNames.Add(285, "MaxDamage")
        AttributeNames.Add(286, "MinDamage")
        AttributeNames.Add(287, "AttackRange")
        AttributeNames.Add(288, "HateValueModifier")
        AttributeNames.Add(289, "TrapDifficulty")
        AttributeNames.Add(290, "StatOne")
        AttributeNames.Add(291, "NumAttackEffects")
        AttributeNames.Add(292, "DefaultAttackType")
        AttributeNames.Add(293, "ItemSkill")
        AttributeNames.Add(294, "AttackDelay")
        AttributeNames.Add(295, "ItemOpposedSkill")
        AttributeNames.Add(296, "ItemSIS")
        AttributeNames.Add(297, "Interaction radius")
        AttributeNames.Add(298, "Slot")
        AttributeNames.Add(299, "LockDifficulty")
        AttributeNames.Add(300, "Members")
        AttributeNames.Add(301, "MinMembers")
        AttributeNames.Add(302, "ClanPrice")
        AttributeNames.Add(303, "ClanUpkeep")
        AttributeNames.Add(304, "ClanType")
        AttributeNames.Add(305, "ClanInstance")
        AttributeNames.Add(306, "VoteCount")
        AttributeNames.Add(307, "MemberType")
        AttributeNames.Add(308, "MemberInstance")
        AttributeNames.Add(309, "GlobalClanType")
        AttributeNames.Add(310, "GlobalClanInstance")
        AttributeNames.Add(311, "ColdDamageModifier")
        AttributeNames.Add(312, "ClanUpkeepInterval")
        AttributeNames.Add(313, "TimeSinceUpkeep")
        AttributeNames.Add(314, "ClanFinalized")
        AttributeNames.Add(315, "NanoDamageModifier")
        AttributeNames.Add(316, "FireDamageModifier")
        AttributeNames.Add(317, "PoisonDamageModifier")
        AttributeNames.Add(318, "NPCostModifier")
        AttributeNames.Add(319, "XPModifier")
        AttributeNames.Add(320, "BreedLimit")
        AttributeNames.Add(321, "GenderLimit")
        AttributeNames.Add(322, "LevelLimit")
        AttributeNames.Add(323, "PlayerKilling")
        AttributeNames.Add(324, "TeamAllowed")
        AttributeNames.Add(325, "WeaponDisallowedType")
        AttributeNames.Add(326, "WeaponDisallowedInstance")
        AttributeNames.Add(327, "Taboo")
        AttributeNames.Add(328, "Compulsion")
        AttributeNames.Add(329, "SkillDisabled")
        AttributeNames.Add(330, "ClanItemType")
        AttributeNames.Add(331, "ClanItemInstance")
        AttributeNames.Add(332, "DebuffFormula")
        AttributeNames.Add(333, "PvP_Rating")
        AttributeNames.Add(334, "SavedXP")
        ' DamageType is stored under 339 and again under 436. AttributeName returns the same text
        ' for both, and AttributeNum returns only one of the two numbers.
        AttributeNames.Add(339, "DamageType")
        AttributeNames.Add(340, "BrainType")
        AttributeNames.Add(341, "XPBonus")
        AttributeNames.Add(342, "HealInterval")
        AttributeNames.Add(343, "HealDelta")
        AttributeNames.Add(344, "MonsterTexture")
        AttributeNames.Add(345, "HasAlwaysLootable")
        AttributeNames.Add(350, "NextXP")
        AttributeNames.Add(352, "SISCap")
        AttributeNames.Add(353, "AnimSet")
        AttributeNames.Add(354, "AttackType")
        AttributeNames.Add(355, "NanoFocusLevel")
        AttributeNames.Add(359, "MonsterData")
        AttributeNames.Add(360, "Scale")
        AttributeNames.Add(361, "HitEffectType")
        AttributeNames.Add(362, "ResurrectDest")
        AttributeNames.Add(363, "NanoInterval")
        AttributeNames.Add(364, "NanoDelta")
        AttributeNames.Add(365, "ReclaimItem")
        AttributeNames.Add(366, "GatherEffectType")
        AttributeNames.Add(367, "VisualBreed")
        AttributeNames.Add(368, "VisualProfession")
        AttributeNames.Add(369, "VisualSex")
        AttributeNames.Add(370, "RitualTargetInst")
        AttributeNames.Add(371, "SkillTimeOnSelectedTarget")
        AttributeNames.Add(372, "LastSaveXP")
        AttributeNames.Add(373, "ExtendedTime")
        AttributeNames.Add(374, "BurstRecharge")
        AttributeNames.Add(375, "FullAutoRecharge")
        AttributeNames.Add(376, "GatherAbstractAnim")
        AttributeNames.Add(377, "CastTargetAbstractAnim")
        AttributeNames.Add(378, "CastSelfAbstractAnim")
        AttributeNames.Add(379, "CriticalIncrease")
        AttributeNames.Add(380, "WeaponRange")
        AttributeNames.Add(381, "NanoRange")
        AttributeNames.Add(382, "SkillLockModifier")
        AttributeNames.Add(383, "InterruptModifier")
        AttributeNames.Add(384, "ACGEntranceStyles")
        AttributeNames.Add(385, "ChanceOfBreakOnSpellAttack")
        AttributeNames.Add(386, "ChanceOfBreakOnDebuff")
        AttributeNames.Add(387, "DieAnim")
        AttributeNames.Add(388, "TowerType")
        AttributeNames.Add(389, "Expansion")
        AttributeNames.Add(390, "LowresMesh")
        AttributeNames.Add(391, "CritialResistance")
        AttributeNames.Add(397, "SelectedTargetType")
        AttributeNames.Add(398, "Corpse_Hash")
        AttributeNames.Add(399, "AmmoName")
        AttributeNames.Add(400, "Rotation")
        AttributeNames.Add(401, "CATAnim")
        AttributeNames.Add(402, "CATAnimFlags")
        AttributeNames.Add(403, "DisplayCATAnim")
        AttributeNames.Add(404, "DisplayCATMesh")
        AttributeNames.Add(405, "School")
        AttributeNames.Add(407, "NanoPoints")
        AttributeNames.Add(408, "TrainSkill")
        AttributeNames.Add(409, "TrainSkillCost")
        AttributeNames.Add(410, "IsFightingMe")
        AttributeNames.Add(412, "MultipleCount")
        AttributeNames.Add(413, "EffectType")
        AttributeNames.Add(414, "ImpactEffectType")
        AttributeNames.Add(415, "CorpseType")
        AttributeNames.Add(416, "CorpseInstance")
        AttributeNames.Add(417, "CorpseAnimKey")
        AttributeNames.Add(418, "UnarmedTemplateInstance")
        AttributeNames.Add(419, "TracerEffectType")
        AttributeNames.Add(420, "AmmoType")
        AttributeNames.Add(421, "CharRadius")
        AttributeNames.Add(422, "ChanceOfUse")
        AttributeNames.Add(423, "CurrentState")
        AttributeNames.Add(424, "ArmourType")
        AttributeNames.Add(425, "RestModifier")
        AttributeNames.Add(426, "BuyModifier")
        AttributeNames.Add(427, "SellModifier")
        AttributeNames.Add(428, "CastEffectType")
        AttributeNames.Add(429, "NPCBrainState")
        AttributeNames.Add(430, "WaitState")
        AttributeNames.Add(431, "SelectedTarget")
        AttributeNames.Add(432, "ErrorCode")
        AttributeNames.Add(433, "OwnerInstance")
        AttributeNames.Add(434, "CharState")
        AttributeNames.Add(435, "ReadOnly")
        AttributeNames.Add(436, "DamageType")
        AttributeNames.Add(437, "CollideCheckInterval")
        AttributeNames.Add(438, "PlayfieldType")
        AttributeNames.Add(439, "NPCCommand")
        AttributeNames.Add(440, "InitiativeType")
        AttributeNames.Add(441, "CharTmp1")
        AttributeNames.Add(442, "CharTmp2")
        AttributeNames.Add(443, "CharTmp3")
        AttributeNames.Add(444, "CharTmp4")
        AttributeNames.Add(445, "NPCCommandArg")
        AttributeNames.Add(446, "NameTemplate")
        AttributeNames.Add(447, "DesiredTargetDistance")
        AttributeNames.Add(448, "VicinityRange")
        AttributeNames.Add(449, "NPCIsSurrendering")
        AttributeNames.Add(450, "StateMachine")
        AttributeNames.Add(451, "NPCSurrenderInstance")
        AttributeNames.Add(452, "NPCHasPatrolList")
        AttributeNames.Add(453, "NPCVicinityChars")
        AttributeNames.Add(454, "ProximityRangeOutdoors")
        AttributeNames.Add(455, "NPCFamily")
        AttributeNames.Add(456, "CommandRange")
        AttributeNames.Add(457, "NPCHatelistSize")
        AttributeNames.Add(458, "NPCNumPets")
        AttributeNames.Add(460, "EffectRed")
        AttributeNames.Add(461, "EffectGreen")
        AttributeNames.Add(462, "EffectBlue")
        AttributeNames.Add(464, "DurationModifier")
        AttributeNames.Add(465, "NPCCryForHelpRange")
        AttributeNames.Add(467, "PetReq1")
        AttributeNames.Add(468, "PetReq2")
        AttributeNames.Add(469, "PetReq3")
        AttributeNames.Add(470, "MapOptions")
        AttributeNames.Add(471, "MapsA")
        AttributeNames.Add(472, "MapsB")
        AttributeNames.Add(473, "FixtureFlags")
        AttributeNames.Add(474, "FallDamage")
        AttributeNames.Add(475, "MaxReflectedProjectileDmg")
        AttributeNames.Add(476, "MaxReflectedMeleeDmg")
        AttributeNames.Add(477, "MaxReflectedEnergyDmg")
        AttributeNames.Add(478, "MaxReflectedChemicalDmg")
        AttributeNames.Add(479, "MaxReflectedRadiationDmg")
        AttributeNames.Add(480, "MaxReflectedColdDmg")
        AttributeNames.Add(481, "MaxReflectedNanoDmg")
        AttributeNames.Add(482, "MaxReflectedFireDmg")
        AttributeNames.Add(483, "MaxReflectedPoisonDmg")
        AttributeNames.Add(484, "ProximityRangeIndoors")
        AttributeNames.Add(485, "PetReqVal1")
        AttributeNames.Add(486, "PetReqVal2")
        AttributeNames.Add(487, "PetReqVal3")
        AttributeNames.Add(488, "TargetFacing")
        AttributeNames.Add(489, "Backstab")
        AttributeNames.Add(490, "OriginatorType")
        AttributeNames.Add(491, "QuestInstance")
        AttributeNames.Add(500, "AnimPos") 'a guess
        AttributeNames.Add(501, "AnimPlay")
        AttributeNames.Add(502, "AnimSpeed")
        AttributeNames.Add(512, "PetType")
        AttributeNames.Add(515, "TowerInstance")
        AttributeNames.Add(516, "AttackShield")
        AttributeNames.Add(517, "SpecialAttackShield")
        AttributeNames.Add(518, "NPCVicinityPlayers")
        AttributeNames.Add(520, "Rnd")
        AttributeNames.Add(521, "SocialStatus")
        AttributeNames.Add(522, "LastRnd")
        AttributeNames.Add(523, "AttackDelayCap")
        AttributeNames.Add(524, "RechargeDelayCap")
        AttributeNames.Add(525, "PercentRemainingHealth")
        AttributeNames.Add(526, "PercentRemainingNano")
        AttributeNames.Add(527, "TargetDistance")
        AttributeNames.Add(528, "TeamCloseness")
        AttributeNames.Add(531, "ExpansionPlayfield")
        AttributeNames.Add(532, "ShadowBreed")
        AttributeNames.Add(534, "DudChance")
        AttributeNames.Add(535, "HealMultiplier")
        AttributeNames.Add(536, "NanoDamageMultiplier")
        AttributeNames.Add(537, "NanoVulnerability")
        AttributeNames.Add(538, "AMSCap")
        AttributeNames.Add(539, "ProcInitiative1")
        AttributeNames.Add(540, "ProcInitiative2")
        AttributeNames.Add(546, "StackingLine2")
        AttributeNames.Add(547, "StackingLine3")
        AttributeNames.Add(548, "StackingLine4")
        AttributeNames.Add(549, "StackingLine5")
        AttributeNames.Add(550, "StackingLine6")
        AttributeNames.Add(551, "StackingOrder")
        AttributeNames.Add(552, "ProcNano1")
        AttributeNames.Add(553, "ProcNano2")
        AttributeNames.Add(556, "ProcChance1")
        AttributeNames.Add(557, "ProcChance2")
        AttributeNames.Add(560, "OTArmedForces")
        AttributeNames.Add(561, "ClanSentinels")
        AttributeNames.Add(562, "OTMed")
        AttributeNames.Add(563, "ClanGaia")
        AttributeNames.Add(564, "OTTrans")
        AttributeNames.Add(565, "ClanVanguards")
        AttributeNames.Add(566, "GOS")
        AttributeNames.Add(567, "OTFollowers")
        AttributeNames.Add(568, "OTOperator")
        AttributeNames.Add(569, "OTUnredeemed")
        AttributeNames.Add(570, "ClanDevoted")
        AttributeNames.Add(571, "ClanConserver")
        AttributeNames.Add(572, "ClanRedeemed")
        AttributeNames.Add(573, "SK")
        AttributeNames.Add(574, "LastSK")
        AttributeNames.Add(575, "NextSK")
        AttributeNames.Add(576, "PlayerOptions")
        AttributeNames.Add(577, "LastPerkResetTime")
        AttributeNames.Add(578, "CurrentTime")
        AttributeNames.Add(579, "ShadowBreedTemplate")
        AttributeNames.Add(580, "NPCVicinityFamily")
        AttributeNames.Add(581, "NPCScriptAMSScale")
        AttributeNames.Add(582, "ApartmentsAllowed")
        AttributeNames.Add(583, "ApartmentsOwned")
        AttributeNames.Add(584, "ApartmentAccessCard")
        AttributeNames.Add(585, "MapsC")
        AttributeNames.Add(586, "MapsD")
        AttributeNames.Add(587, "NumberOfTeamMembers")
        AttributeNames.Add(588, "ActionCategory")
        AttributeNames.Add(589, "PlayfieldProxy")
        AttributeNames.Add(592, "UnsavedXP")
        AttributeNames.Add(593, "RegainXPPercentage")
        AttributeNames.Add(598, "ExtendedFlags")
        AttributeNames.Add(600, "NewbieHP")
        AttributeNames.Add(601, "HPLevelUp")
        AttributeNames.Add(602, "HPPerSkill")
        AttributeNames.Add(603, "NewbieNP")
        AttributeNames.Add(604, "NPLevelUp")
        AttributeNames.Add(605, "NPPerSkill")
        AttributeNames.Add(700, "ACGItemSeed")
        AttributeNames.Add(701, "ACGItemLevel")
        AttributeNames.Add(702, "ACGItemTemplateID")
        AttributeNames.Add(703, "ACGItemTemplateID2")
        AttributeNames.Add(704, "ACGItemCategoryID")
        AttributeNames.Add(800, "QuestBoothDifficulty")
        AttributeNames.Add(801, "QuestASMinimumRange")
        AttributeNames.Add(802, "QuestASMaximumRange")
        AttributeNames.Add(889, "TargetDistanceChange")
        AttributeNames.Add(900, "TideRequiredDynelID")
        ' The highest attribute numbers in the table, far outside the main range.
        AttributeNames.Add(1001, "Type")
        AttributeNames.Add(1002, "Instance")

        ' Inverts AttributeNames into AttributeNums so AttributeNum can go from name to number. It
        ' must run after every AttributeNames entry is added, or later names would be missing from
        ' the reverse map.
        Dim a As DictionaryEntry
        For Each a In AttributeNames
            ' The guard is needed because AttributeNames repeats some names (MissionBits,
            ' DamageType). Without it, Add would throw ArgumentException on the second occurrence.
            ' With it, the first entry met during enumeration is kept.
            If AttributeNums.ContainsKey(a.Value) = False Then
                AttributeNums.Add(a.Value, a.Key)
            End If
        Next

    End Sub

    ''' <summary>
    ''' CInt is needed because the table keys are boxed Integers and a boxed Long would never match.
    ''' An ActionNum outside the Integer range makes CInt throw OverflowException.
    ''' </summary>
    Public Function ActionName(ByVal ActionNum As Long) As String
        'Returns the name for ActionNum (or 'Action_NUM' if none found.)

        Dim Name As String = CStr(ActionNames(CInt(ActionNum)))

        ' A missing key makes the indexer return Nothing, and CStr keeps it as Nothing. VB's
        ' string = treats Nothing as equal to "", so this test catches unknown numbers. For
        ' example, ActionName(50) returns "Action_50".
        If Name = "" Then Name = "Action_" & ActionNum

        Return Name

    End Function

    ''' <summary>
    ''' AttrNum is already an Integer, so it matches the Integer keys without conversion.
    ''' </summary>
    Public Function AttributeName(ByVal AttrNum As Integer) As String
        'Returns the name for attribute number AttrNum.

        Dim Result As String = CStr(AttributeNames(AttrNum))

        ' The indexer gives Nothing for an absent key, which compares equal to "".
        ' AttributeName(40) therefore returns "Attr_40".
        If Result = "" Then
            Return "Attr_" & CStr(AttrNum)
        Else
            ' Shortens the three combined names to one part each: 54 gives "Level", 62 gives
            ' "ClanTokens" and 75 gives "OmniTokens". Other names pass through unchanged, because
            ' each Replace only changes its exact text.
            Return Result.Replace("Alignment/ClanTokens", "ClanTokens").Replace("Level/NCUCost", "Level").Replace("Strain/OmniTokens", "OmniTokens")
        End If
    End Function

    ''' <summary>
    ''' Looks a name up in AttributeNums and returns its number, or -1 when the name is unknown.
    ''' Matching is case-sensitive, and a Nothing name makes the Hashtable indexer throw
    ''' ArgumentNullException.
    ''' </summary>
    Public Function AttributeNum(ByVal AttrName As String) As Integer
        Dim Answer As Integer

        ' An absent name makes the indexer return Nothing, and CInt(Nothing) is 0. So 0 here can
        ' mean either "Flags", which really is 0, or not found.
        Answer = CInt(AttributeNums(AttrName))
        ' Answer = Nothing compares the Integer with its default, 0. Only in that case is
        ' ContainsKey needed, to separate "Flags" (returns 0) from an unknown name (returns -1).
        If Answer = Nothing AndAlso Not AttributeNums.ContainsKey(AttrName) Then Return -1

        ' For a known name the stored number comes back, for example AttributeNum("Strength")
        ' gives 16.
        Return Answer
    End Function


    ''' <summary>
    ''' Turns a raw attribute value into display text by choosing a value table from the attribute
    ''' number. Each table case applies CInt to AttrValue, so a value outside the Integer range
    ''' throws OverflowException. A missed lookup falls through to the plain number at the end.
    ''' </summary>
    Public Function AttributeValue(ByVal AttrNum As Long, ByVal AttrValue As Long) As String
        'Returns the name for attribute value

        Dim Result As String
        Dim Loop1 As Integer
        Dim Temp As String

        ' Attribute numbers with no case of their own go to Case Else and are shown as their
        ' decimal value.
        Select Case AttrNum
            ' AttributeValue(76, 1) gives "Weapon".
            Case 76  ' equipment page
                Result = CStr(EquipmentPageNames(CInt(AttrValue)))
            ' For these attributes the value is itself an attribute number, so it is looked up in
            ' AttributeNames. For example, AttributeValue(339, 92) gives "EnergyAC". The name is
            ' not shortened by the Replace calls that AttributeName applies.
            Case 339, 436, 440   ' DamageType, Damagetype, InitiativeType
                Result = CStr(AttributeNames(CInt(AttrValue)))
            ' Profession and VisualProfession share one table, so AttributeValue(60, 1) and
            ' AttributeValue(368, 1) both give "Soldier".
            Case 60, 368 ' Profession, VisualProfession
                Result = CStr(ProfessionNames(CInt(AttrValue)))
            ' Breed and VisualBreed share BreedNames. AttributeValue(4, 3) gives "Nanomage".
            Case 4, 367 ' Breed, VisualBreed
                Result = CStr(BreedNames(CInt(AttrValue)))
            ' Sex and VisualSex share GenderNames. AttributeValue(59, 2) gives "Male".
            Case 59, 369 ' Sex, VisualSex
                Result = CStr(GenderNames(CInt(AttrValue)))
            ' Side and TeamSide share SideNames. AttributeValue(33, 2) gives "Omni".
            Case 33, 213 ' Side, TeamSide
                Result = CStr(SideNames(CInt(AttrValue)))
            ' AttributeValue(405, 4) gives "Psi"; 0 or 6 fall back to the number.
            Case 405 ' School
                Result = CStr(SchoolNames(CInt(AttrValue)))
            ' The value must equal one of the listed counter codes exactly; AttributeValue(251,
            ' 1001) gives "Has At Most 0 Healing Pets".
            Case 251 ' Pets
                Result = CStr(PetCounterNames(CInt(AttrValue)))
            ' The whole value is one key, so only 0 or a single listed bit gives a name.
            ' AttributeValue(471, 64) gives "Broken Shores", while 65 gives "65".
            Case 471 ' MapsA
                Result = CStr(MapsANames(CInt(AttrValue)))
            ' Same exact-value rule as MapsA; AttributeValue(472, 4096) gives "Newland City".
            Case 472 ' MapsB
                Result = CStr(MapsBNames(CInt(AttrValue)))
            ' AttributeValue(47, 2) gives "Fat".
            Case 47 ' Fatness
                Result = CStr(FatnessNames(CInt(AttrValue)))
            ' AttributeValue(470, 8) gives "Machines", while a combined value such as 12 gives
            ' "12".
            Case 470 ' MapOption
                Result = CStr(MapOptionNames(CInt(AttrValue)))
            ' Features is a bitmask, so every set bit is named and the names are joined with ", ".
            ' For example, 5 has bits 0 and 2 set and gives "PVP, Moving".
            Case 224 'Features
                Temp = ""
                ' Checks positions 0 to 31 in ascending order, so names always appear from the
                ' lowest bit to the highest. Bits 32 and above are never examined.
                For Loop1 = 0 To 31
                    ' Position 31 counts as set only when bits 31 to 63 of the Long are all set
                    ' (see CheckBit). So -2147483648 gives "Feature_31", while 2147483648 gives
                    ' nothing for that bit.
                    If CheckBit(AttrValue, Loop1) = True Then
                        If Temp <> "" Then Temp = Temp & ", "
                        ' A position with no FeatureNames entry reads as Nothing, which compares
                        ' equal to "", so it is written as Feature_ plus the position. For
                        ' example, 65536 (bit 16) gives "Feature_16".
                        If CStr(FeatureNames(Loop1)) <> "" Then
                            Temp = Temp & CStr(FeatureNames(Loop1))
                        Else
                            Temp = Temp & "Feature_" & CStr(Loop1)
                        End If
                    End If
                Next
                Result = Temp
            ' CStr of the Long gives its decimal digits, for example 250 becomes "250".
            Case Else
                Result = Replace(Replace(Replace(CStr(AttrValue), "Alignment/ClanTokens", "ClanTokens"), "Level/NCUCost", "Level"), "Strain/OmniTokens", "OmniTokens")
        End Select

        ' Catches every table case whose key was missing (CStr of Nothing compares equal to ""),
        ' and a Features value of 0 that named no bits. In both cases the plain number is shown:
        ' AttributeValue(60, 20) gives "20" and AttributeValue(224, 0) gives "0".
        If Result = "" Then Result = CStr(AttrValue)

        Return Result
    End Function


    ''' <summary>
    ''' Returns Nothing, not a fallback text, for a position outside 0 to 31. A caller must handle
    ''' that before using the result as text.
    ''' </summary>
    Public Function CanFlagName(ByVal Pos As Integer) As String
        Return CStr(CanFlagNames(Pos))
    End Function

    ''' <summary>
    ''' Like CanFlagName, a position outside 0 to 31 gives Nothing rather than a generated name.
    ''' </summary>
    Public Function FlagName(ByVal Pos As Integer) As String
        Return CStr(FlagNames(Pos))
    End Function

    ''' <summary>
    ''' FuncNum is already an Integer, so it can index the table without conversion.
    ''' </summary>
    Public Function FuncName(ByVal FuncNum As Integer) As String
        'Returns the name for FuncNum (or 'Func_NUM' if none found.)

        Dim Name As String = CStr(FunctionNames(FuncNum))

        ' A missing key gives Nothing, which compares equal to "". FuncName(53001) therefore
        ' returns "Func_53001".
        If Name = "" Then Name = "Func_" & FuncNum

        Return Name

    End Function

    ''' <summary>
    ''' CInt is needed to match the Integer keys, and an EventNum outside the Integer range throws
    ''' OverflowException.
    ''' </summary>
    Public Function OnName(ByVal EventNum As Long) As String
        'Returns the name for EventNum (or 'On_NUM' if none found.)

        Dim Name As String = CStr(OnNames(CInt(EventNum)))

        ' OnName(5) gives "OnHit", while OnName(6) has no entry and gives "On_6".
        If Name = "" Then Name = "On_" & EventNum

        Return Name

    End Function


    ''' <summary>
    ''' CInt is needed to match the Integer keys. OpName(999) hits the "Not Set" entry instead of
    ''' the fallback.
    ''' </summary>
    Public Function OpName(ByVal OpNum As Long) As String
        'Returns the name for OpNum (or 'Op_NUM' if none found.)

        Dim Name As String = CStr(OperatorNames(CInt(OpNum)))

        ' OpName(4) gives "And", while OpName(80) gives "Op_80".
        If Name = "" Then Name = "Op_" & OpNum

        Return Name

    End Function

    ''' <summary>
    ''' Positions start at 1, so 0 or anything above 15 returns Nothing.
    ''' </summary>
    Public Function PlacementArmorFlagName(ByVal Pos As Integer) As String
        Return CStr(PlacementArmorFlagNames(Pos))
    End Function

    ''' <summary>
    ''' Valid positions are 1 to 13; any other position returns Nothing.
    ''' </summary>
    Public Function PlacementImplantFlagName(ByVal Pos As Integer) As String
        Return CStr(PlacementImplantFlagNames(Pos))
    End Function

    ''' <summary>
    ''' Valid positions are 1 to 15; 0 and higher values return Nothing.
    ''' </summary>
    Public Function PlacementWeaponFlagName(ByVal Pos As Integer) As String
        Return CStr(PlacementWeaponFlagNames(Pos))
    End Function

    ''' <summary>
    ''' CInt is needed to match the Integer keys, and a TargNum outside the Integer range throws
    ''' OverflowException.
    ''' </summary>
    Public Function TargetName(ByVal TargNum As Long) As String
        'Returns the name for TargNum (or 'Target_NUM' if none found.)

        Dim Name As String = CStr(TargetNames(CInt(TargNum)))

        ' TargetName(23) gives "SelectedTarget", while TargetName(5) gives "Target_5".
        If Name = "" Then Name = "Target_" & TargNum

        Return Name

    End Function


End Class
