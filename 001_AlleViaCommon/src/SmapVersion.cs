using System;

namespace AlleVia.Common
{
	/// <summary>
	/// A catalogue or part version "major.minor[.revision]" such as "5.50". The databases store it as the integer
	/// major * 10000 + minor * 100 + revision; the empty version is -1. A text that is not such a version throws.
	/// </summary>
	public class SmapVersion : IComparable<SmapVersion>
	{
		private readonly int _value;

		public SmapVersion() : this(-1)
		{
		}

		public SmapVersion(int value)
		{
			_value = value;
		}

		public SmapVersion(int major, int minor, int revision = 0) : this(major * 10000 + minor * 100 + revision)
		{
		}

		public SmapVersion(string version) : this(Parse(version))
		{
		}

		public int Major => _value / 10000;

		public int Minor => _value / 100 % 100;

		public int Revision => _value % 100;

		public int ToInteger() => _value;

		public int CompareTo(SmapVersion other) => _value.CompareTo(other._value);

		public bool IsOlderThan(SmapVersion other) => CompareTo(other) < 0;

		public override bool Equals(object obj) => obj is SmapVersion other && other._value == _value;

		public override int GetHashCode() => _value;

		public override string ToString() => _value < 0 ? "" : Revision == 0 ? $"{Major}.{Minor:00}" : $"{Major}.{Minor:00}.{Revision:00}";

		private static int Parse(string version)
		{
			var parts = version.Trim().Split('.');
			return new SmapVersion(int.Parse(parts[0]), parts.Length > 1 ? int.Parse(parts[1]) : 0, parts.Length > 2 ? int.Parse(parts[2]) : 0)._value;
		}
	}
}
