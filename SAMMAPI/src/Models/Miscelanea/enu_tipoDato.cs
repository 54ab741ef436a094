/*
 * Codes for the data kind of a value, numbered zero to six.
 */
namespace Models.Miscelanea
{
    public enum enu_tipoDato
    {
        _string=0,
        _integer = 1,
        _datetime = 2,
        _double = 3,
        _boolean = 4,
        _foranea = 5,
        _esUrl = 6
    }
}
