/*
 * Mutable point of three public double coordinates, all zero unless given.
 */
namespace velreVan
{
    public class wpsPoint
    {
        public double x;
        public double y;
        public double z;

        public wpsPoint()
        {
            x = 0;
            y = 0;
            z = 0;
        }
        /// <summary>
        /// Assigns the three arguments to x, y and z in order.
        /// </summary>
        public wpsPoint(double x1, double y1, double z1)
        {
            x = x1; y = y1; z = z1;
        }
    }
}
