using System;
using System.Linq;
using Xunit;

namespace Squid.Tests
{
    public class MMLTests
    {
        [Fact]
        public void Play_SoundsNotesRestsAndOctaves_AndRejectsAnEmptyOrFaultyText()
        {
            var Log = new DeviceLog();
            var Player = new MML();
            // O4C is note 0x30 here, so C+ and D- both give 0x31 and E gives 0x34. The > raises
            // the next C to 0x3C, << drops it to 0x24, and R sends nothing.
            Player.Play("T240L16 O4C+D-E8.R16>C<<C");
            // The 11 messages are one program change plus five notes, each with an on and an off.
            var Sent = Log.Wait(11);
            Assert.Equal(new[] { "0000C0", "703190", "703180", "703190", "703180", "703490", "703480", "703C90", "703C80", "702490", "702480" },
                         Sent.Select(m => m.Msg));
            // E8. (188 ms) and R16 (62 ms) lie between E and >C
            Assert.InRange(Sent[7].Ms - Sent[5].Ms, 240, 400);
            // The throwing overload rejects both an empty text and a zero length.
            Assert.Throws<MML_Exception>(() => Player.Play(""));
            Assert.Throws<MML_Exception>(() => new MML().Play("CL0C"));
        }

        [Fact]
        public void Properties_StartThePlay_AndOutOfRangeValuesAreIgnored()
        {
            var Log = new DeviceLog();
            // Values set here hold: channel 3 appears as statuses 93, 83 and C3, Violin as program
            // 0x28, and Volume 100 as velocity 0x64.
            var Player = new MML { Channel = 3, Tempo = 120, Octave = 4, Volume = 100, GateStep = 4, Tone = MML.ToneConst.Violin, Duration = 8 };
            // Each of these values lies one step past its range and is dropped without throwing,
            // so the settings above still apply when CC plays.
            Player.Tempo = 241;
            Player.Octave = 11;
            Player.Volume = 128;
            Player.GateStep = 9;
            Player.Tone = (MML.ToneConst)128;
            Player.Duration = 129;
            Player.Play("CC");
            var Sent = Log.Wait(5);
            Assert.Equal(new[] { "0028C3", "643093", "643083", "643093", "643083" }, Sent.Select(m => m.Msg));
            // Duration 8 at tempo 120 is 250 ms a note, held for GateStep 4/8 of it
            Assert.InRange(Sent[2].Ms - Sent[1].Ms, 120, 200);
            // A gap of 245 to 400 ms between note-ons is one eighth note at tempo 120.
            Assert.InRange(Sent[3].Ms - Sent[1].Ms, 245, 400);
        }

        [Theory]
        [InlineData("L8T120CC")]
        [InlineData("T120L8CC")]
        public void DefaultLength_FollowsTheTempoAndL_InEitherOrder(string Text)
        {
            var Log = new DeviceLog();
            new MML().Play(Text);
            var Sent = Log.Wait(5);
            // At T120 an eighth lasts 250 ms, so the gap between note-ons must match whether L8
            // comes before or after T120.
            Assert.InRange(Sent[3].Ms - Sent[1].Ms, 245, 400);
        }

        [Fact]
        public void Cancel_EndsThePlayAfterTheNoteSounding()
        {
            var Log = new DeviceLog();
            var Player = new MML();
            // A hundred sixteenths at T240 would run about 6.25 s, so the play is still going when
            // it is cancelled at 300 ms.
            Player.Play("T240L16" + new string('C', 100));
            System.Threading.Thread.Sleep(300);
            Player.Cancel();
            // Wait(0) returns once the log has gone 200 ms without growing.
            var Sent = Log.Wait(0);
            Assert.InRange(Sent.Count, 3, 30);
            Assert.EndsWith("80", Sent.Last().Msg);
        }

        [Theory]
        [InlineData("", 1)]
        [InlineData(null, 3)]
        [InlineData("CT59C", 4)]
        [InlineData("CO11C", 5)]
        [InlineData("CL0C", 6)]
        [InlineData("CQ9C", 7)]
        [InlineData("CV16C", 8)]
        [InlineData("C@V128C", 8)]
        [InlineData("C@128C", 9)]
        [InlineData("CDX", 10)]
        [InlineData("C[Cx]", 10)]
        public void PlayWithErrChar_RejectsAFaultyTextBeforeSendingAnyOfIt(string Text, int Code)
        {
            var Log = new DeviceLog();
            int ErrChar = 0;
            Assert.False(new MML().Play(Text, ref ErrChar));
            Assert.Equal(Code, ErrChar);
            // The whole text is checked first, so even the leading C is never sent.
            Assert.Empty(Log.Wait(0));
        }

        [Fact]
        public void PlayWithErrChar_SoundsChannelsTogether_EachWithItsOwnState()
        {
            var Log = new DeviceLog();
            var Player = new MML();
            int ErrChar = 0;
            Assert.True(Player.Play("O6CC", ref ErrChar));
            // A second play on a channel that is still sounding returns false with code 2.
            Assert.False(Player.Play("C", ref ErrChar));
            Assert.Equal(2, ErrChar);
            Player.Channel = 1;
            Assert.True(Player.Play("CC", ref ErrChar));
            var Sent = Log.Wait(10);
            var On0 = Sent.Where(m => m.Msg == "704890").ToList();
            // O6 on channel 0 gives 0x48, while channel 1 keeps its own default octave and gives
            // 0x3C.
            var On1 = Sent.Where(m => m.Msg == "703C91").ToList();
            Assert.Equal(2, On0.Count);
            Assert.Equal(2, On1.Count);
            Assert.InRange(On1[0].Ms - On0[0].Ms, 0, 100);
        }

        [Fact]
        public void PlayStrings_PutsElementIOnChannelI_AndAFaultyPartStopsAtItsFault()
        {
            var Log = new DeviceLog();
            // Element 2 sounds its first C before X stops it. The empty element 3 sends nothing,
            // not even a program change.
            new MML().Play(new[] { "C", "O6C", "CXC", "" });
            var Sent = Log.Wait(9).Select(m => m.Msg).ToList();
            // Channels play at once, so the messages are compared after sorting.
            Assert.Equal(new[] { "0000C0", "0000C1", "0000C2", "703C80", "703C82", "703C90", "703C92", "704881", "704891" }, Sent.OrderBy(m => m));
        }

        [Fact]
        public void StopAll_EndsEveryPlay_WithNoNoteLeftSounding()
        {
            var Log = new DeviceLog();
            var Player = new MML();
            string Long = "T240L16" + new string('C', 100);
            int ErrChar = 0;
            Player.Play(Long);
            Player.Channel = 4;
            Player.Play(Long, ref ErrChar);
            Player.Play(new[] { Long, Long });
            System.Threading.Thread.Sleep(300);
            Assert.True(Player.StopAll());
            var Sent = Log.Wait(0);
            Assert.InRange(Sent.Count, 8, 60);
            // Character 4 is the status nibble, so equal counts of 8 and 9 mean each note-on got
            // its note-off. Program changes count in neither.
            Assert.Equal(Sent.Count(m => m.Msg[4] == '8'), Sent.Count(m => m.Msg[4] == '9'));
        }

        [Fact]
        public void Test_SoundsAScaleOnTheChannel()
        {
            var Log = new DeviceLog();
            new MML { Channel = 2 }.Test();
            var Sent = Log.Wait(17);
            // Note-ons on channel 2 climb the C major scale from 0x3C to 0x48.
            Assert.Equal(new[] { "3C", "3E", "40", "41", "43", "45", "47", "48" },
                         Sent.Where(m => m.Msg.EndsWith("92")).Select(m => m.Msg.Substring(2, 2)));
        }

        [Fact]
        public void ChordNames_DifferIgnoringCase_AndEachPlaysItsOwnChordFromItsRoot()
        {
            Assert.Equal(180, MML.ChordName.Select(Name => Name.ToUpper()).Distinct().Count());
            // the tabs of TestMML: C 0-14, D 15-44, E 45-74, F 75-104, G 105-119, A 120-149, B 150-179
            Assert.All(Enumerable.Range(0, 180), i => Assert.Equal("CDEFGAB"[new[] { 15, 45, 75, 105, 120, 150, 180 }.Count(Start => Start <= i)], MML.ChordName[i][0]));

            var Log = new DeviceLog();
            new MML().Play("T240L64" + string.Concat(MML.ChordName.Select(Name => "[" + Name.ToLower() + "]")));
            var Sent = Log.Wait(1000);
            var Chords = new System.Collections.Generic.List<string>();
            // Starting at 1 skips the program change. Each pass reads one chord's run of note-ons,
            // then the matching run of note-offs.
            for (int k = 1; k < Sent.Count; )
            {
                var Ons = Sent.Skip(k).TakeWhile(m => m.Msg.EndsWith("90")).Select(m => Convert.ToInt32(m.Msg.Substring(2, 2), 16)).ToArray();
                var Offs = Sent.Skip(k + Ons.Length).TakeWhile(m => m.Msg.EndsWith("80")).Select(m => Convert.ToInt32(m.Msg.Substring(2, 2), 16));
                Assert.Equal(Ons, Offs);
                string Name = MML.ChordName[Chords.Count];
                // The gaps in "C D EF G A B" make each letter's index its semitone above C, so Bb
                // gives 11 − 1 = 10 and a lowest note of 70.
                int Root = "C D EF G A B".IndexOf(Name[0]) + (Name.Length < 2 ? 0 : Name[1] == '#' ? 1 : Name[1] == 'b' ? -1 : 0);
                Assert.Equal(60 + Root, Ons.Min());
                Assert.InRange(Ons.Length, 3, 4);
                Chords.Add(string.Join(" ", Ons));
                k += Ons.Length * 2;
            }
            // No two chord names play the same set of notes.
            Assert.Equal(180, Chords.Distinct().Count());
            Assert.Equal("60 63 67 70", Chords[MML.ChordName.ToList().IndexOf("Cm7")]);
        }
    }
}
