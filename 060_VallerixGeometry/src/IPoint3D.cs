namespace Vallerix.Geometry
{
	/// <summary>
	/// Base interface for any container of 3D co-ordinate values.
	/// </summary>
	public interface IPoint3D
    {
		/// <summary>
		/// X co-ordinate value.
		/// </summary>
		double X { get; set; }
		/// <summary>
		/// Y co-ordinate value.
		/// </summary>
		double Y { get; set; }
		/// <summary>
		/// Z co-ordinate value.
		/// </summary>
		double Z { get; set; }

		/// <summary>
		/// Clones the point, returning an identical copy.
		/// </summary>
		Point3D Clone();

		/// <summary>
		/// Calculates the linear distance between two points.
		/// </summary>
		double DistanceTo(Point3D Point);
		/// <summary>
		/// Tests this point for the same co-ordinates as another.
		/// </summary>
		bool IsEqualTo(Point3D Point);
		/// <summary>
		/// Translates this point by the vector.
		/// </summary>
		void TranslateBy(Vector3D Vec);
		/// <summary>
		/// Transforms this point by a matrix multiplication.
		/// </summary>
		void TransformBy(Matrix3D Mat);

		/// <summary>
		/// Adds another point to this point and returns a new point without modifying this or the Point parameter.
		/// </summary>
		Point3D Add(Point3D Point);
		/// <summary>
		/// Substracts another point to this point and returns a new point without modifying this or the Point parameter.
		/// </summary>
		Point3D Subtract(Point3D Point);

		/// <summary>
		/// Every class inherits ToString from object, so this declaration does not force an
		/// implementer to override it. Point arguments and results use the concrete Point3D type
		/// rather than IPoint3D, so other implementations cannot be passed to these members.
		/// </summary>
		string ToString();
	}
}
