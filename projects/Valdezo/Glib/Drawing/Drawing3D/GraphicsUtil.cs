/*
 * Builds a 3D view matrix from a viewer position, converts vectors between Cartesian and spherical
 * or polar form, and turns a path into a comma list of points. ViewTransformMatrix3D translates by
 * the negated eye position and rotates a quarter turn about X. It then applies two rotations
 * chosen by the coordinate kind and scales by screen distance over half the viewport size.
 * FromCartesian and ToCartesian pack (distance, azimuth, elevation) into X, Y, Z. Defuzz snaps
 * tiny values to zero so the conversions avoid dividing by zero.
 */
using System;
using System.Drawing;
using System.Text;
using System.Globalization;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	public class GraphicsUtil
	{
		public static Matrix3D ViewTransformMatrix3D(Coordinate coor, float azimuth, float elevation, double distance, SizeF location, double screenDistance)
		{
			double r,r2;
			// Cartesian input uses absolute values as the X, Y, Z eye offsets, so each translation
			// component is zero or negative.
			double az = Math.Abs(azimuth);
			double el = Math.Abs(elevation);
			double ds = Math.Abs(distance);

			double t = Math.PI /2;
			double cosAlpha = 0, sinAlpha = 0;

			Matrix3D m = new Matrix3D();
			Matrix3D m1 = new Matrix3D();
			Vector3D v = new Vector3D();

			switch(coor)
			{
				case Coordinate.Cartesian:
					v.X = -(float)az;
					v.Y = -(float)el;
					v.Z = -(float)ds;
					break;
				case Coordinate.Spherical:
					// Azimuth is shifted back a quarter turn; distance 10, elevation 0, azimuth 0
					// gives a translation of (0, 10, 0).
					r = -distance * Math.Cos(elevation);
					v = new Vector3D((float)(r * Math.Cos(azimuth - t)), (float)(r * Math.Sin(azimuth - t)),(float)(-distance * Math.Sin(elevation)));
				break;
			}

			m.Translate(v.X, v.Y, v.Z);
			m.RotateX((float)t);

			switch(coor)
			{
				case Coordinate.Cartesian:
					// Sums the squares, so r2 is the Euclidean length;
					// with az 3 and el 4, r is 25 and r2 is 5.
					r = az * az + el * el;
					r2 = Math.Sqrt(r);
					// When az and el are both 0, r2 is 0 and these divisions give NaN.
					cosAlpha = -el / r2;
					sinAlpha = az / r2;

					m1 = new Matrix3D((float)cosAlpha, 0, (float)sinAlpha, 0,
						0, 1, 0, 0,
						(float)(-sinAlpha), 0, (float)cosAlpha,0,
						0, 0, 0, 1);
					// This rotation is multiplied in now because m1 is replaced by the tilt
					// matrix, which is multiplied after the switch.
					m.Multiply(m1);

					// Tilt uses horizontal over full length; with az 3, el 4, ds 12, r2 becomes
					// 13, cosAlpha 5/13 and sinAlpha -12/13.
					cosAlpha = r2;
					r2 = Math.Sqrt(r + ds * ds);
					cosAlpha /= r2;
					sinAlpha = -ds/r2;
					m1 = new Matrix3D(1, 0, 0, 0,
						0, (float)cosAlpha, (float)(-sinAlpha), 0,
						0, (float)sinAlpha, (float)cosAlpha,0,
						0, 0, 0, 1);
					break;
				case Coordinate.Spherical:
					m.RotateY(azimuth);
					m1.Reset();
					m1.RotateX(-elevation);
					break;
			}
			m.Multiply(m1);

			// With screenDistance 100 and width 400 the X factor is 0.5; the Z factor -1 flips the
			// depth sign.
			v = new Vector3D((float)(screenDistance / (0.5 *location.Width)),(float) (screenDistance / (0.5 *location.Height)), -1);
			m.Scale(v.X, v.Y, v.Z);

			return m;
		}

		public static System.Drawing.Drawing2D.Matrix ViewTransformMatrix2D(float rotate, float distance, PointF location, float screenDistance)
		{
			System.Drawing.Drawing2D.Matrix m = new System.Drawing.Drawing2D.Matrix();
			return m;
		}

		// Chuyển đổi từ hệ tọa độ Descard sang hệ tọa độ (ds, azimuth, elevation)
		// ds= (x^ + y^ + z^)^ 1/2
		// azimuth = Atan(y/x)
		// elevation = Atan((x^+y^)^(1/2) / z)
		public static Vector3D FromCartesian (Coordinate coor, Vector3D u)
		{
			double ds =0, r=0, azimuth = 0, elevation = 0;

			if (coor == Coordinate.Cartesian) return u;
			else if (coor == Coordinate.Spherical)
			{
				// Casting to double before squaring keeps precision for large floats.
				r = (double)u.X * u.X + (double)u.Y * u.Y;
				ds = Math.Sqrt(r + (double)u.Z * u.Z);
				// A near-zero X gives a fixed quarter-turn azimuth instead of dividing by zero;
				// Atan2 keeps the quadrant, so (-1,-1) and (1,1) give different angles.
				if (Defuzz(u.X) ==0) azimuth = u.Y < 0 ? -Math.PI/2 : Math.PI/2;
				else azimuth = Math.Atan2(u.Y, u.X);
				// Elevation is measured from +Z, so a point in the XY plane gets a quarter turn
				// and (1, 0, 1) gives pi/4.
				if (Defuzz(u.Z) ==0) elevation = Math.PI/2;
				else elevation = Math.Atan(Math.Sqrt(r) / u.Z);
				return new Vector3D((float)ds, (float)azimuth, (float)elevation);
			}
			else
			{
				ds = Math.Sqrt((double)u.X * u.X + (double)u.Y * u.Y);
				if (Defuzz(u.X) == 0) azimuth = u.Y < 0 ? -Math.PI/2 : Math.PI/2;
				else azimuth = Math.Atan2(u.Y, u.X);
				return new Vector3D((float)ds,(float) azimuth, 0);
			}
		}

		public static Vector3D ToCartesian (Coordinate coor, Vector3D u)
		{
			double distance = 0, azimuth = 0, elevation =0, sinElevation = 0;

			if (coor == Coordinate.Cartesian) return u;
			else if (coor == Coordinate.Spherical)
			{
				distance = u.X;
				azimuth = u.Y;
				elevation = u.Z;
				sinElevation = Math.Sin(elevation);
				return new Vector3D((float)(distance * Math.Cos(azimuth) * sinElevation), 
					(float)(distance * Math.Sin(azimuth) * sinElevation), 
					(float)(distance * Math.Cos(elevation)));
			}
			else
			{
				// Any other coordinate kind is treated as polar, and Z passes through unchanged.
				distance = u.X;
				azimuth = u.Y;
				return new Vector3D((float)(distance * Math.Cos(azimuth)),
					(float)(distance * Math.Sin(azimuth)), u.Z);
			}
		}

		public static float Defuzz(float f)
		{
			if (Math.Abs(f)<1E-6) return 0;
			else return f;
		}

		public static float ToRadians(float angle)
		{
			return (float)Math.PI / 180 * angle;
		}

		public static float ToDegrees(float angle)
		{
			return 180 / (float)Math.PI * angle;
		}

		public static string GetImageMapPolygon(PointF location, GraphicsPath gp)
		{
			// Each point is offset by location; location (10,5) with points (1,2),(3,4) gives
			// "11,7,13,9", and an empty path gives "".
			PointF[] points = gp.PathPoints;
			StringBuilder sb = new StringBuilder();

			for(int i = 0; i < points.Length; i++)
			{
				sb.Append((location.X + points[i].X).ToString(CultureInfo.InvariantCulture));
				sb.Append(",");
				sb.Append((location.Y + points[i].Y).ToString(CultureInfo.InvariantCulture));
				if (i < points.Length - 1) sb.Append(",");
			}
			return sb.ToString();
		}
	}
}
