namespace MineLor
{
	public interface ITextConvertible
	{
		string ToText();
		void FromText(string text);
	}
}
