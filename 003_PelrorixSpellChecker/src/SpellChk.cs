using System;
using System.IO;
using System.Text;
using System.Collections;
using System.Text.RegularExpressions;

namespace Pelrorix.SpellChecker
{
	/// <summary>
	/// Class for Spell Checking using Soundex
	/// 
	/// Sample Usage:
	/// -------------------------------
	/// Make an instance of the class and load the lexicon file. the lexicon file should have only one word per line.
	/// Now call the doSpellChk() pasing it a sample sentence or a single word.
	/// The funcion returns an arraylist. Each element is a string with a texual pair consisting of
	/// the misspelt word and the suggestion.
	/// </summary>
	public class SpellChk
	{
		private string	sWordListPath;
		private Hashtable	ht;
		private Hashtable	htKeyMap;

		/// <summary>
		/// Class Contructor
		/// </summary>
		/// <param name="dirPath">Path to lexicon file</param>
		public SpellChk(string dirPath)
		{
			sWordListPath = dirPath;
		}

		/// <summary>
		/// Function to load the Lexicon
		/// </summary>
		public void loadLexicon()
		{
			try
			{
				StreamReader sr = new StreamReader (sWordListPath, System.Text.Encoding.ASCII);
				sr.BaseStream.Seek(0, SeekOrigin.Begin);
				ht = new Hashtable();
				htKeyMap = new Hashtable();
				string chkWord = "";
				string soundEx = "";
				string strKeyAppend = "";
				while(sr.Peek() > -1)
				{	
					soundEx = strKeyAppend ="";
					chkWord = sr.ReadLine();
					soundEx = getSoundexCode(chkWord);
					
					// The word is keyed trimmed and in lowercase, matching the lowercase lookup
					// in doSpellChk.
					if(!ht.ContainsKey(chkWord.Trim().ToLower()))
						ht.Add(chkWord.Trim().ToLower(),soundEx);

					// A word listed twice is kept once in ht but appended again here, so it can
					// appear twice in the suggestions for its code.
					if(!htKeyMap.ContainsKey(soundEx) )
						htKeyMap.Add(soundEx,chkWord.Trim());
					else
					{
						strKeyAppend = (string)htKeyMap[soundEx];
						strKeyAppend = strKeyAppend + "," + chkWord;
						htKeyMap[soundEx] = strKeyAppend;
					}
					
				}
				sr.Close();	
			}
			catch(Exception e)
			{
				// Rethrown as a plain Exception carrying only the message, so callers cannot catch
				// the original exception type.
				throw new Exception( e.Message);
			}
		}

		/// <summary>
		/// This Function Calculates the Soundex code for a given string
		/// </summary>
		/// <param name="s">String to get the Soundex code for</param>
		/// <returns>Soundex equivalent for the given string</returns>
		public string getSoundexCode(string s)
		{
			try
			{
				StringBuilder soundex = new StringBuilder();
				// An empty input returns an empty code rather than a padded one.
				if( s.Length > 0 )
				{
					// Always start with the same letter
					soundex.Append(char.ToUpper(s[0]));

					// Digits from the remainder of the string
					for(int i = 1; i < s.Length && soundex.Length < 4; i++)
					{
						// Vowels and other unlisted characters encode to an empty string, which
						// adds nothing but still separates equal digits. For example, "Robert"
						// gives R, 1, 6, 3, which is "R163".
						string chiffre = EncodeChar(s[i]);    
						// Do not put consecutive digits
						if( chiffre != EncodeChar(s[i-1]) )
							soundex.Append(chiffre);            
					}

					// Fill the rest with 0s
					for (int i = soundex.Length; i < 4; i++)
						soundex.Append("0");
				}
				return soundex.ToString();
			}
			catch(Exception ex)
			{
				throw new Exception(ex.Message);
			}
		}

		/// <summary>
		/// helper function for Soundex method
		/// Looks up and returns the soundex code for the given character
		/// </summary>
		/// <param name="c">Character to search for</param>
		/// <returns>Soundex equivalent for the given character</returns>
		private static string EncodeChar(char c)
		{
			switch (char.ToLower(c))
			{
				case 'b' :
				case 'f' :
				case 'p' :
				case 'v' :
					return "1";
				case 'c' :
				case 'g' :
				case 'j' :
				case 'k' :
				case 'q' :
				case 's' :
				case 'x' :
				case 'z' :
					return "2";
				case 'd' :
				case 't' :
					return "3";
				case 'l' :
					return "4";
				case 'm' :
				case 'n' :
					return "5";
				case 'r' :
					return "6";
				default:
					return string.Empty;
			}
		}
		/// <summary>
		/// This functions takes a misspelt word and a comma delimited string containing words.
		/// It returns words that match partially. the definition of partial match is as follows:
		/// Take the misspelt word and keep the part after its middle. So, if the misspelt word is suggestionn we get
		/// tionn. Now Match all words with this, the words that contain it are returned as suggestions
		/// </summary>
		/// <param name="orgWord">misspelt word</param>
		/// <param name="pStr">Comma delimited string with words</param>
		/// <returns>Comma delimited string with matched words that match the partial match</returns>
		private string getFilteredSuggestions(string orgWord,string pStr)
		{
			try
			{
				// For "suggestionn" (length 11), endPoint is 5 and the fragment starts at index 6,
				// giving "tionn".
				int endPoint =	System.Math.Abs((orgWord.Length/2));
				string sugStr = orgWord.Substring(endPoint+1,orgWord.Length-(endPoint+1));
				Match m;
				// The fragment is escaped so punctuation in it is matched literally and not read
				// as regex syntax.
				string matchPrefix = Regex.Escape(sugStr);
				string sugList = "";
				Regex r = new Regex(matchPrefix, RegexOptions.IgnoreCase );  
				string[] tempStr = pStr.Split(',');
				for(int i=0;i<tempStr.Length;i++)
				{
					m = r.Match(tempStr[i]);
					if(m.Success == true)
						sugList = sugList + tempStr[i] + ",";
				}
      
				// Candidates that contain the fragment are joined back with commas, or "Not in
				// List" is returned when none do.
				return (sugList == "")?"Not in List":sugList.Substring(0,sugList.Length-1);
			}
			catch(Exception e)
			{
				throw new Exception(e.Message);
			}
		}
		/// <summary>
		/// Does the Actual Spell Checking of the given sentence
		/// </summary>
		/// <param name="sampleSentence">sentence to be checked</param>
		/// <returns>ArrayList of misspellings and suggestions</returns>
		public ArrayList doSpellChk(string sampleSentence)
		{
			try
			{
				// The text is split on single spaces only. Runs of spaces yield empty entries,
				// which the length check below skips.
				char[] delimiter = new char[]{' '};
				string[] words = sampleSentence.Split(delimiter);
				string soundEx ="";
				ArrayList mispelling = new ArrayList(1);

				for(int usrCnt = 0; usrCnt < words.Length; usrCnt ++)
				{
					// The length is tested before trimming, so a three-character token such as
					// "ab." is checked as "ab".
					if(words[usrCnt].Length > 2)
					{
						// At most one trailing and then one leading punctuation character is
						// removed.
						if(words[usrCnt].EndsWith(".") || words[usrCnt].EndsWith(",")  || words[usrCnt].EndsWith(";" )
							|| words[usrCnt].EndsWith(":") || words[usrCnt].EndsWith("|") || words[usrCnt].EndsWith("}")
							|| words[usrCnt].EndsWith(")") || words[usrCnt].EndsWith("]") || words[usrCnt].EndsWith(">")
							|| words[usrCnt].EndsWith("!") || words[usrCnt].EndsWith("*") || words[usrCnt].EndsWith("?"))
							words[usrCnt] = words[usrCnt].Substring(0,words[usrCnt].Length-1);

						if(words[usrCnt].StartsWith("(") || words[usrCnt].StartsWith("<")  || words[usrCnt].StartsWith("$") 
							|| words[usrCnt].StartsWith("@") || words[usrCnt].StartsWith("&") || words[usrCnt].StartsWith("{" )
							|| words[usrCnt].StartsWith("[") || words[usrCnt].StartsWith("~") || words[usrCnt].StartsWith("`"))
							words[usrCnt] = words[usrCnt].Substring(1);

						// ht is null until loadLexicon has run.
						if(ht.ContainsKey(words[usrCnt].ToLower()) )
						{
							continue;
						}

						soundEx =  this.getSoundexCode(words[usrCnt]);		

						// An unknown word with no lexicon entries under its code is not reported
						// at all.
						if(htKeyMap.ContainsKey(soundEx))
						{
							// Each result has the form "word~suggestion,suggestion".
							string word = words[usrCnt] + "~" + getFilteredSuggestions(words[usrCnt],htKeyMap[soundEx].ToString());
							mispelling.Add(word);
						}
					}
				}
				return mispelling;
			}
			catch(Exception ex)
			{	
				throw new Exception(ex.Message);
			}
		}
	
		/// <summary>
		/// Returns the words in the Current Lexicon
		/// </summary>
		/// <returns>wordcount as string</returns>
		public string getWordListWordCount()
		{
			return ht.Count.ToString();
		}

		/// <summary>
		/// Returns the number of distinct Soundex codes
		/// </summary>
		/// <returns>code count as string</returns>
		public string getSndXWordListCount()
		{
			return htKeyMap.Count.ToString();
		}

		/// <summary>
		/// Frees the memory occupied by the lexicon which is inmemory
		/// </summary>
		public void flushWordList()
		{
			if(ht.Count > 0)
				ht.Clear();
		}
		/// <summary>
		/// Frees the memory occupied by the soundexprecomputedxwordlist which is inmemory
		/// </summary>
		public void flushSndXWordList()
		{
			if(htKeyMap.Count > 0)
				htKeyMap.Clear();
		}
		
		/// <summary>
		/// Reloads the lexicon, rebuilding both wordlist and soundex wordlist
		/// </summary>
		public void reloadWordLists()
		{
			// loadLexicon builds new tables, so the previous contents are replaced and not merged.
			loadLexicon();
		}
	}
}
