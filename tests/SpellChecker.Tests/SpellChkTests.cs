/*
 * xUnit tests for SpellChk against a five-word lexicon written to a fresh temporary file. xUnit
 * builds a new instance for each test, so each test gets its own file, which Dispose deletes. Most
 * tests go through Loaded, which constructs the checker and then calls loadLexicon.
 */
using System;
using System.IO;
using Pelrorix.SpellChecker;
using Xunit;

namespace Pelrorix.SpellChecker.Tests
{
	public class SpellChkTests : IDisposable
	{
		/// <summary>
		/// GetTempFileName already creates an empty file, which the constructor then overwrites.
		/// </summary>
		private readonly string sLexicon = Path.GetTempFileName();

		public SpellChkTests()
		{
			File.WriteAllLines(sLexicon, new[] { "robert", "rupert", "table", "tablet", "house" });
		}

		public void Dispose()
		{
			File.Delete(sLexicon);
		}

		private SpellChk Loaded()
		{
			SpellChk chk = new SpellChk(sLexicon);
			chk.loadLexicon();
			return chk;
		}

		[Fact]
		public void LoadLexiconCountsWordsAndSoundexCodes()
		{
			SpellChk chk = Loaded();
			// Counts come back as strings, not integers.
			Assert.Equal("5", chk.getWordListWordCount());
			// robert and rupert share R163, table and tablet share T140 and T143 apart.
			Assert.Equal("4", chk.getSndXWordListCount());
		}

		[Fact]
		public void MisspeltWordGetsSuggestionsAndKnownWordNone()
		{
			// Appended before loading, so this test's lexicon holds six words.
			File.AppendAllLines(sLexicon, new[] { "Sydney" });
			SpellChk chk = Loaded();
			Assert.Equal(new object[] { "robbert~robert,rupert" }, chk.doSpellChk("robbert").ToArray());
			// A capitalised lexicon entry is known too, as words are looked up in lowercase.
			Assert.Empty(chk.doSpellChk("House table. Sydney"));
		}

		[Fact]
		public void SuggestionsNeedTheWordsSecondHalfElseNotInList()
		{
			SpellChk chk = Loaded();
			// The surrounding punctuation is stripped before the word is reported.
			Assert.Equal(new object[] { "robrta~Not in List" }, chk.doSpellChk("(robrta,").ToArray());
			// Short tokens and words without lexicon entries under their code are not reported.
			Assert.Empty(chk.doSpellChk("xy zzzzz"));
		}

		[Fact]
		public void SoundexCode()
		{
			SpellChk chk = new SpellChk(sLexicon);
			Assert.Equal("R163", chk.getSoundexCode("Robert"));
			Assert.Equal("T140", chk.getSoundexCode("table"));
			// An empty word gives an empty code rather than throwing.
			Assert.Equal("", chk.getSoundexCode(""));
		}

		[Fact]
		public void FlushEmptiesTheListsAndReloadRebuildsThem()
		{
			SpellChk chk = Loaded();
			chk.flushWordList();
			chk.flushSndXWordList();
			Assert.Equal("0", chk.getWordListWordCount());
			Assert.Equal("0", chk.getSndXWordListCount());
			chk.reloadWordLists();
			Assert.Equal("5", chk.getWordListWordCount());
		}

		[Fact]
		public void MissingLexiconFailsWithItsMessage()
		{
			SpellChk chk = new SpellChk(sLexicon + ".missing");
			// Assert.Throws matches the exact type, so a subclass of Exception would fail this
			// test.
			Exception ex = Assert.Throws<Exception>(() => chk.loadLexicon());
			Assert.Contains(".missing", ex.Message);
		}
	}
}
