Option Strict On
Option Explicit On
Imports System

''' <summary>
''' Licensing protocol mode
''' </summary>
Public Enum LicensingProtocol As Short

    SoftwareShield = 0
    RLAv1 = 1
End Enum

''' <summary>
''' Bit-flag values: each member after None is a distinct power of two, so features combine with Or
''' and are tested with And, e.g. F1 Or F3 = 1 + 4 = 5, and 5 And F3 = 4.
''' </summary>
Public Enum FeatureType As Long

    [None] = 0

    F1 = 1

    F2 = 2

    F3 = 4

    F4 = 8

    F5 = 16

    F6 = 32

    F7 = 64

    F8 = 128

    F9 = 256

    F10 = 512

    F11 = 1024

    F12 = 2048

    F13 = 4096

    F14 = 8192

    F15 = 16384

    F16 = 32768

    F17 = 65536

    F18 = 131072

    F19 = 262144

    F20 = 524288

    F21 = 1048576

    F22 = 2097152

    F23 = 4194304

    F24 = 8388608

    F25 = 16777216

    F26 = 33554432

    F27 = 67108864

    F28 = 134217728

    F29 = 268435456

    F30 = 536870912

    F31 = 1073741824

    ''' <summary>
    ''' From here on the values exceed Integer.MaxValue (2147483647), which is why the enum is
    ''' backed by Long.
    ''' </summary>
    F32 = 2147483648

    F33 = 4294967296

    F34 = 8589934592

    F35 = 17179869184

    F36 = 34359738368

    F37 = 68719476736

    F38 = 137438953472

    F39 = 274877906944

    F40 = 549755813888

    F41 = 1099511627776

    F42 = 2199023255552

    F43 = 4398046511104

    F44 = 8796093022208
End Enum
