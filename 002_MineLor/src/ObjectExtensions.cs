using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace MineLor
{
	/// <summary>
	/// Extension Method
	/// </summary>
	public static class ObjectExtensions
	{
		/// <summary>
		/// Make a clone of this but using serialization instead of MemberwiseClone().
		/// </summary>
		/// <param name="element"></param>
		/// <returns></returns>
		public static T DeepClone<T>(this T element)
		{
			using (MemoryStream memoryStream = new MemoryStream())
			{
				BinaryFormatter binaryFormatter = new BinaryFormatter();
				// The type must be marked serializable for BinaryFormatter, or Serialize throws.
				binaryFormatter.Serialize(memoryStream, element);
				memoryStream.Seek(0L, SeekOrigin.Begin);
				return (T)binaryFormatter.Deserialize(memoryStream);
			}
		}

		/// <summary>
		/// Check self is nullable or not.
		/// </summary>
		/// <param name="type"></param>
		/// <returns></returns>
		public static bool IsNullable(this Type type)
		{
			if (type.IsGenericType)
			{
				Type genericTypeDefinition = type.GetGenericTypeDefinition();
				if (genericTypeDefinition != null)
				{
					return genericTypeDefinition == typeof(Nullable<>);
				}
			}
			return false;
		}

		/// <summary>
		/// Check an interface implemented by another type or not.
		/// </summary>
		/// <param name="type"></param>
		/// <param name="interfaceType"></param>
		/// <returns></returns>
		public static bool Implements(this Type type, Type interfaceType)
		{
			// Looks the interface up by full name, ignoring case only when the flag is true; here
			// it is false.
			return type.GetInterface(interfaceType.FullName, false) != null;
		}
	}
}
