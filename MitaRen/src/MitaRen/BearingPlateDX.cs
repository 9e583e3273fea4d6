/*
 * Holds three public double fields on a DeepExEntity subtype, with no methods.
 */
namespace MitaRen
{
    public class BearingPlateDX : DeepExEntity
    {
        public double b;
        public double h;
        public double t;
    }
}
