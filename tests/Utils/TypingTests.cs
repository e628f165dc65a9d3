using Xunit;

namespace Tests.Utils
{
	public class TypingTests
	{
		[Theory]
		[InlineData("Telex", "tieengs vieetj ", "tiếng việt ")]
		[InlineData("Telex", "Vieetj Nam", "Việt Nam")]
		[InlineData("Telex 2", "dduowngf ", "đường ")]
		[InlineData("VNI", "tie61ng vie65t ", "tiếng việt ")]
		public void TypesVietnamese(string keyMap, string keys, string expected)
		{
			Assert.Equal(expected, new Typist(keyMap).Type(keys));
		}
	}
}
