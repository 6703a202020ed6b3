/*
 * Stores a box as two corner points, kept exactly as given; the constructor assigns a to MinCorner
 * and b to MaxCorner without comparing or reordering them.
 */
using devDept.Geometry;

namespace devDept.Eyeshot.Entities
{
    internal sealed class Box3D
    {
        public Box3D(Point3D a, Point3D b)
        {
            this.MinCorner = a;
            this.MaxCorner = b;
        }

        public Point3D MinCorner { get { return this.minCorner; } set { this.minCorner = value; } }
        public Point3D MaxCorner { get { return this.maxCorner; } set { this.maxCorner = value; } }

        Point3D minCorner, maxCorner;

    } // End of Box3D class
} // End of namespace
