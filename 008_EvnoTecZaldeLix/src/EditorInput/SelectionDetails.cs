using System;
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using System.Text;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.EditorInput
{
	/// <summary> Details of a selection of subobjects. (read-only)
	/// </summary>
	public class SelectionDetails
	{
		private ObjectId[] mObjIds;

		private Matrix3d mMatrix3d;

		/// <summary> Get the containers - eg. parent blocks or xrefs. (read-only)
		/// </summary>
		public ObjectId[] GetContainers()
		{
			return this.mObjIds;
		}

		/// <summary> Convert to string with format.
		/// </summary>
		public string ToString(IFormatProvider provider)
		{
			StringBuilder stringBuilder = new StringBuilder();
			// Produces "(" + transform + each container id with no separator + ")". The ids ignore
			// the provider.
			stringBuilder.Append("(");
			stringBuilder.Append(this.mMatrix3d.ToString(provider));
			ObjectId[] array = this.mObjIds;
			checked
			{
				for (int i = 0; i < array.Length; i++)
				{
					stringBuilder.Append(array[i].ToString());
				}
				stringBuilder.Append(")");
				return stringBuilder.ToString();
			}
		}

		/// <summary> Get the string representation.
		/// </summary>
		public override string ToString()
		{
			return this.ToString(null);
		}

		/// <summary> Get the transformation applied to the object (read-only)
		/// </summary>
		public Matrix3d Transform
		{
			get
			{
				return this.mMatrix3d;
			}
		}
	}
}
