// A 4x4 transform for row vectors (v * M); each operation appends to the current matrix.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// Row-vector convention: the translation sits in the fourth row, and each operation
	/// right-multiplies the current matrix, so the operation called first is applied to a point
	/// first.
	/// </summary>
	public class Matrix3D
	{
		private float[,] m = new float[4, 4];
		public Matrix3D() { Reset(); }
		public Matrix3D(float m11, float m12, float m13, float m14, float m21, float m22, float m23, float m24,
			float m31, float m32, float m33, float m34, float m41, float m42, float m43, float m44)
		{
			m = new float[,] { { m11, m12, m13, m14 }, { m21, m22, m23, m24 }, { m31, m32, m33, m34 }, { m41, m42, m43, m44 } };
		}
		public void Reset()
		{
			m = new float[4, 4];
			// Zeroes everything, then sets the diagonal to 1, giving the identity, under which
			// Transform returns a point unchanged.
			for (int i = 0; i < 4; i++) m[i, i] = 1;
		}
		public void Multiply(Matrix3D other)
		{
			// The product is built in a fresh array because writing into m while the loops still
			// read it would corrupt later entries.
			float[,] r = new float[4, 4];
			for (int i = 0; i < 4; i++)
				for (int j = 0; j < 4; j++)
					for (int k = 0; k < 4; k++)
						r[i, j] += m[i, k] * other.m[k, j];
			m = r;
		}
		public void Translate(float dx, float dy, float dz)
		{
			Multiply(new Matrix3D(1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, dx, dy, dz, 1));
		}
		public void Scale(float sx, float sy, float sz)
		{
			Multiply(new Matrix3D(sx, 0, 0, 0, 0, sy, 0, 0, 0, 0, sz, 0, 0, 0, 0, 1));
		}
		public void RotateX(float angle)
		{
			float c = (float)Math.Cos(angle), s = (float)Math.Sin(angle);
			// Example on a reset matrix: angle pi/2 gives c=0 and s=1, so Transform maps (0,1,0)
			// to (0,0,1); the angle is in radians, as Math.Cos takes it.
			Multiply(new Matrix3D(1, 0, 0, 0, 0, c, s, 0, 0, -s, c, 0, 0, 0, 0, 1));
		}
		public void RotateY(float angle)
		{
			float c = (float)Math.Cos(angle), s = (float)Math.Sin(angle);
			Multiply(new Matrix3D(c, 0, -s, 0, 0, 1, 0, 0, s, 0, c, 0, 0, 0, 0, 1));
		}
		public Vector3D Transform(Vector3D v)
		{
			// Takes w as 1 and ignores the fourth column, so there is no perspective divide; the
			// fourth row adds the translation.
			float x = v.X * m[0, 0] + v.Y * m[1, 0] + v.Z * m[2, 0] + m[3, 0];
			float y = v.X * m[0, 1] + v.Y * m[1, 1] + v.Z * m[2, 1] + m[3, 1];
			float z = v.X * m[0, 2] + v.Y * m[1, 2] + v.Z * m[2, 2] + m[3, 2];
			return new Vector3D(x, y, z);
		}
	}
}
