/*
 * Names four value kinds; zero is VT_UNDEFINED, the enum's default value.
 */
using selriLia;

public enum UdilValType { VT_UNDEFINED = 0, VT_STRING = 1, VT_INT = 2, VT_FLOAT = 3 };
