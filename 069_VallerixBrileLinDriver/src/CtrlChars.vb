' Control characters named by letter; each value is that letter's alphabet position, e.g. M = 13.
Namespace Vallerix.BrileLin.Driver

  Public Enum CtrlChars
    A = 1
    B = 2
    C = 3
    D = 4
    E = 5
    F = 6
    G = 7
    H = 8
    I = 9
    K = 11
    M = 13
    O = 15
    P = 16
    Q = 17
    R = 18
    S = 19
    T = 20
    V = 22
    W = 23
    X = 24
    Y = 25
    Z = 26
  End Enum

End Namespace
