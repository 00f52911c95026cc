/*
 * Plays MML (Music Macro Language) strings through a Windows MIDI output device, which the
 * constructor opens. Each note, rest, chord and setting command becomes a timed winmm short
 * message. Play(string) and Play(string, ref int) first run the string through a clone with
 * CheckOnly set. That makes ExecMML parse the whole string without sending or sleeping, so syntax
 * errors surface as MML_Exception on the caller's thread. Real playback runs ExecMML on a
 * BackgroundWorker, either the player's own or that of a per-channel part made by MemberwiseClone.
 * Each part copies the player's current settings and shares its device handle and Parts list.
 * Stopping works through PlayFlag, which the parse loop tests before each command, and Dispose
 * stops everything before closing the handle.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using Microsoft.VisualBasic;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Threading;
using System.Runtime.CompilerServices;

namespace Squid
{
    public class MML : IDisposable
    {
        private const int KEY_NUM = 60;
        /// <summary>
        /// Handle filled in by midiOutOpen. MemberwiseClone copies it into every part, so all
        /// channels send through the one device the player opened.
        /// </summary>
        private int HDL;
        private string Cmd;
        private int Num;
        /// <summary>
        /// True while ExecMML's command loop may go on. Cancel clears it so the loop ends before
        /// its next command, and ExecMML clears it when it reaches the end of the string.
        /// </summary>
        private bool PlayFlag;
        /// <summary>
        /// Milliseconds for one quarter note, 60000 / tempo; tempo 120 gives 500.
        /// </summary>
        private int Speed;
        /// <summary>
        /// Milliseconds of the current default note length, Speed * LengStep. Notes, rests and
        /// chords written without their own length use it.
        /// </summary>
        private int LengG;
        /// <summary>
        /// Milliseconds for a note or rest that carries its own length digits. It applies to that
        /// one command only and never changes the default.
        /// </summary>
        private int LengI;
        /// <summary>
        /// Default note length counted in quarter notes: 4 / length value, times any dot factor. So
        /// L8 gives 0.5 and L4. gives 1.5.
        /// </summary>
        private float LengStep;
        /// <summary>
        /// When set, Send and Wait do nothing, so ExecMML becomes a fast syntax pass that still
        /// throws on the first bad command.
        /// </summary>
        private bool CheckOnly;
        /// <summary>
        /// Clones started by StartPart, one per played string. Every access is under lock (Parts),
        /// and entries are pruned once their worker is no longer busy.
        /// </summary>
        private List<MML> Parts = new List<MML>();
        private string[] ToneNo = new string[KEY_NUM];
        private string[] ScaleChar = new string[] { "C", "C+", "D", "D+", "E", "F", "F+", "G", "G+", "A", "A+", "B" };

        private BackgroundWorker _bgwPlay;
        /// <summary>
        /// The setter moves the DoWork subscription to the new worker. On a clone the old worker is
        /// the player's, and removing the clone's handler from it matches nothing, because that
        /// delegate was added with the player as its target. So the player keeps its own wiring and
        /// the clone's new worker runs the clone's ExecMML.
        /// </summary>
        private BackgroundWorker bgwPlay
        {
            [DebuggerNonUserCode]
            get
            {
                return this._bgwPlay;
            }
            // Synchronized serializes setter calls on one instance, so the unsubscribe and
            // subscribe steps of two assignments don't interleave.
            [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
            set
            {
                if (this._bgwPlay != null)
                {
                    this._bgwPlay.DoWork -= this.backgroundWorker_DoWork;
                }
                this._bgwPlay = value;
                if (this._bgwPlay != null)
                {
                    this._bgwPlay.DoWork += this.backgroundWorker_DoWork;
                }
            }
        }

        /// <summary>
        /// Backing fields for the public settings. ExecMML changes Octave, Tempo, Volume, GateStep
        /// and Tone on the instance that runs it. Playback on the player's own worker therefore
        /// leaves the player's settings altered, while a part only changes its clone.
        /// </summary>
        private int ChannelValue;
        private int TempoValue;
        private int OctaveValue;
        private int VolumeValue;
        private int GateStepValue;
        private ToneConst ToneValue;
        private int DurationValue;

        /// <summary>
        /// 同時に演奏するパートのチャネルとMML文字列です。
        /// </summary>
        public struct MmlSet
        {
            public int Channel;
            public string MML;
        }

        /// <summary>
        /// 和音名（C, DbとD, EbとE, FとF#, G, AbとA, BbとBのタブ順）。
        /// </summary>
        public static string[] ChordName = new string[180];
        /// <summary>
        /// Semitone offsets of each chord's notes from C of the current octave, in the same order
        /// as ChordName. ExecMML adds Octave * 12 to each.
        /// </summary>
        private static int[][] ChordNote = new int[180][];
        /// <summary>
        /// The index equals the root's semitone above C, and the static constructor adds it to
        /// every interval from KindNote.
        /// </summary>
        private static string[] RootName = { "C", "Db", "D", "Eb", "E", "F", "F#", "G", "Ab", "A", "Bb", "B" };
        private static string[] KindName = { "", "m", "7", "m7", "maj7", "mM7", "6", "m6", "sus4", "7sus4", "dim", "dim7", "aug", "m7-5", "add9" };
        /// <summary>
        /// Intervals in semitones above the root for the KindName entry at the same index; add9
        /// reaches 14, past the octave.
        /// </summary>
        private static int[][] KindNote = { new[] { 0, 4, 7 }, new[] { 0, 3, 7 }, new[] { 0, 4, 7, 10 }, new[] { 0, 3, 7, 10 }, new[] { 0, 4, 7, 11 },
                                            new[] { 0, 3, 7, 11 }, new[] { 0, 4, 7, 9 }, new[] { 0, 3, 7, 9 }, new[] { 0, 5, 7 }, new[] { 0, 5, 7, 10 },
                                            new[] { 0, 3, 6 }, new[] { 0, 3, 6, 9 }, new[] { 0, 4, 8 }, new[] { 0, 3, 6, 10 }, new[] { 0, 4, 7, 14 } };

        // ErrChar 4～9 に当たる例外メッセージ
        private static string[] ErrText = { "テンポの指定に間違いが有ります！", "オクターブの指定に間違いが有ります！", "音長の指定に間違いが有ります！",
                                            "ゲート・ステップ比の指定に間違いが有ります！", "音量の指定に間違いが有ります！", "音色の指定に間違いが有ります！" };

        /// <summary>
        /// Fills the 180 slots tab by tab. Tabs C and G have 3 columns and the other five tabs 6,
        /// each with 5 rows, so 2 * 15 + 5 * 30 = 180. Columns 0–2 use the tab's first root and
        /// columns 3–5 the next semitone, and row * 3 + column % 3 picks the kind.
        /// </summary>
        static MML()
        {
            // タブC・Gは根音1つで3列、他のタブは根音2つで各3列（n = 行 * 列数 + 列）
            int[] TabRoot = { 0, 1, 3, 5, 7, 8, 10 };
            // i runs on across all tabs, so each tab's slots follow straight after the previous
            // tab's.
            int i = 0;
            for (int Tab = 0; Tab < 7; Tab++)
            {
                // Tab index 4 holds root 7 (G). With 3 columns the (n % Cols) / 3 term stays 0, so
                // only one root is used.
                int Cols = (Tab == 0 | Tab == 4) ? 3 : 6;
                for (int n = 0; n < Cols * 5; n++, i++)
                {
                    // Example: tab 1 (roots Db and D) with n = 4 gives Root = 1 + 4 / 3 = 2 (D)
                    // and Kind = 0 * 3 + 4 % 3 = 1 (m). Slot 15 + 4 = 19 becomes Dm with notes 2,
                    // 5 and 9.
                    int Root = TabRoot[Tab] + (n % Cols) / 3;
                    int Kind = (n / Cols) * 3 + n % 3;
                    ChordName[i] = RootName[Root] + KindName[Kind];
                    // Offsets are relative to C, not to the root, so chords on B reach up to 11 +
                    // 14 = 25.
                    ChordNote[i] = Array.ConvertAll(KindNote[Kind], Note => Note + Root);
                }
            }
        }

        /// <summary>
        /// Program numbers 0–127 of the General MIDI instrument set; the value is sent as the data
        /// byte of a program change message.
        /// </summary>
        public enum ToneConst
        {
            AcousticGrandPiano      = 0,            // アコースティックピアノ
            BrightAcousticPiano     = 1,            // ブライトアコースティックピアノ
            ElectricGrandPiano      = 2,            // ElectricGrandPiano
            HonkeyTonkPiano         = 3,            // HonkeyTonkPiano
            ElectricPiano1          = 4,            // Electric Piano 1
            ElectricPiano2          = 5,            // Electric Piano 2
            Harpsichord             = 6,            // ハープシコード
            Clavi                   = 7,            // Clavi
            Celesta                 = 8,            // Celesta
            Glockenspiel            = 9,            // Glockenspiel
            MusicBox                = 10,           // Music Box
            Vibraphone              = 11,           // Vibraphone
            Marinmba                = 12,           // Marinmba
            Xylophone               = 13,           // Xylophone
            TubularBells            = 14,           // TubularBells
            Dulcimer                = 15,           // Dulcimer
            DrawbarOrgan            = 16,           // ドローバーオルガン
            PercussiveOrgan         = 17,           // パーカッシブオルガン
            RockOrgan               = 18,           // ロックオルガン
            ChurchOrgan             = 19,           // チャーチオルガン
            ReedOrgan               = 20,           // リードオルガン
            Accordion               = 21,           // アコーディオン
            Harmonica               = 22,           // ハーモニカ
            TangoAccordion          = 23,           // Tango  Accordion(Concertina)
            AcousticGuitar_nylon    = 24,           // アコースティックギター（ナイロン）
            AcousticGuitar_steel    = 25,           // アコースティックギター（スチール）
            ElectricGuitar_jazz     = 26,           // エレキギター（ジャズ）
            ElectricGuitar_clean    = 27,           // エレキギター（クリーン）
            ElectricGuitar_muted    = 28,           // エレキギター（ミュート）
            OverdrivenGuitar        = 29,           // オーバードライブギター
            DistortionGuitar        = 30,           // ディストーションギター
            Guitarharmonics         = 31,           // Guitarharmonics
            AcousticBass            = 32,           // アコースティックベース
            ElectricBass_finger     = 33,           // エレキベース（フィンガー）
            ElectricBass_pick       = 34,           // エレキベース（ピック）
            FretlessBass            = 35,           // フレットレスベース
            SlapBass1               = 36,           // Slap Bass 1
            SlapBass2               = 37,           // Slap Bass 2
            SynthBass1              = 38,           // Synth Bass 1
            SynthBass2              = 39,           // Synth Bass 2
            Violin                  = 40,           // バイオリン
            Viola                   = 41,           // Viola
            Cello                   = 42,           // Cello
            Contrabass              = 43,           // Contrabass
            TremoloStrings          = 44,           // Tremolo Strings
            PizzicatoStrings        = 45,           // Pizzicato Strings
            OrchestralHarp          = 46,           // オーケストラルハープ
            Timpani                 = 47,           // ティンパニ
            StringEmsemble1         = 48,           // ストリングアンサンブル１
            StringEmsemble2         = 49,           // ストリングアンサンブル２
            SynthString1            = 50,           // SynthStrings1
            SynthString2            = 51,           // SynthStrings2
            ChoirAahs               = 52,           // Choir  Aahs
            VoiceOohs               = 53,           // Voice  Oohs
            SynthVox                = 54,           // Synth Voice
            OrchestraHit            = 55,           // オーケストラヒット
            Trumpet                 = 56,           // トランペット
            Trombone                = 57,           // トロンボーン
            Tuba                    = 58,           // チューバ
            MutedTrumpet            = 59,           // ミュートトランペット
            FrenchHorn              = 60,           // フレンチホルン
            BrassSection            = 61,           // ブラスセクション１
            SynthBrass1             = 62,           // SynthBrass1
            SynthBrass2             = 63,           // SynthBrass2
            SopranoSax              = 64,           // ソプラノサックス
            AltoSax                 = 65,           // アルトサックス
            TenorSax                = 66,           // テナーサックス
            BaritoneSax             = 67,           // バリトンサックス
            Oboe                    = 68,           // オーボエ
            EnglishHorn             = 69,           // EnglishHorn
            Bossoon                 = 70,           // バスーン
            Clarinet                = 71,           // クラリネット
            Piccolo                 = 72,           // ピッコロ
            Flute                   = 73,           // フルート
            Recorder                = 74,           // リコーダー
            PanFlute                = 75,           // パンフルート
            BlownBottle             = 76,           // Blown Bottle
            Shakuhachi              = 77,           // Shakuhachi
            Whistle                 = 78,           // Whistle
            Ocarina                 = 79,           // Ocarina
            Lead1_square            = 80,           // Lead1 (square)
            Lead2_sawtooth          = 81,           // Lead2 (sawtooth)
            Lead3_calliope          = 82,           // Lead3 (calliope lead)
            Lead4_chiff             = 83,           // Lead4 (chiff lead)
            Lead5_charang           = 84,           // Lead5 (charang)
            Lead6_voice             = 85,           // Lead6 (voice)
            Lead7_fifths            = 86,           // Lead7 (fifths)
            Lead8_bass_lead         = 87,           // Lead8 (bass + lead)
            Pad1_newage             = 88,           // Pad1 (new age)
            Pad2_warm               = 89,           // Pad2 (warm)
            Pad3_polysynth          = 90,           // Pad3 (polysynth)
            Pad4_choir              = 91,           // Pad4 (choir)
            Pad5_bowed              = 92,           // Pad5 (bowed)
            Pad6_metallic           = 93,           // Pad6 (metallic)
            Pad7_halo               = 94,           // Pad7 (halo)
            Pad8_sweep              = 95,           // Pad8 (sweep)
            Fx1_rain                = 96,           // Fx1 (rain)
            Fx2_soundtrack          = 97,           // Fx2 (soundtrack)
            Fx3_crystal             = 98,           // Fx3 (crystal)
            Fx4_atmosphere          = 99,           // Fx4 (atmosphere)
            Fx5_brightness          = 100,          // Fx5 (brightness)
            Fx6_goblins             = 101,          // Fx6 (goblins)
            Fx7_echoes              = 102,          // Fx7 (echoes)
            Fx8_sci_fi              = 103,          // Fx8 (sci-fi)
            Sitar                   = 104,          // シタール
            Banjo                   = 105,          // バンジョー
            Shamisen                = 106,          // 三味線
            Koto                    = 107,          // 琴
            Kalimba                 = 108,          // カリンバ
            Bagpipe                 = 109,          // バグパイプ
            Fiddle                  = 110,          // 擦弦楽器
            Shanai                  = 111,          // シャナイ
            TinkleBell              = 112,          // チンクルベル
            Agogo                   = 113,          // アゴゴ
            SteelDrums              = 114,          // スチールドラム
            Woodblock               = 115,          // ウッドブロック
            Taiko                   = 116,          // 太鼓
            MelodicTom              = 117,          // メロディックタム
            SynthDrum               = 118,          // シンセドラム
            ReverseCymbal           = 119,          // リバースシンバル
            GuitarFretNoise         = 120,          // Guitar, Fret Noise
            BreathNoise             = 121,          // Breath Noise
            Seashore                = 122,          // Seashore
            BirdTweet               = 123,          // Bird Tweet
            TelephoneRing           = 124,          // Telephone Ring
            Helicopter              = 125,          // Helicopter
            Applause                = 126,          // Applause
            Gunshot                 = 127           // Gunshot
        }


        /// <summary>
        /// midiOutGetNumDevs returns the number of output devices, and midiOutOpen returns 0 on
        /// success, which the constructor tests.
        /// </summary>
        [DllImport("winmm.dll", CharSet = CharSet.Auto)]
        private static extern int midiOutOpen(ref int hMidiOut, int uDeviceID, int dwCallback, int dwInstance, int dwFlags);

        /// <summary>
        /// midiOutShortMsg takes one packed int: status byte in the low byte, first data byte above
        /// it, second data byte above that. Send builds this value from hex text.
        /// </summary>
        [DllImport("winmm.dll", CharSet = CharSet.Auto)]
        private static extern int midiOutShortMsg(int hMidiOut, int dwMsg);

        [DllImport("winmm.dll", CharSet = CharSet.Auto)]
        private static extern int midiOutClose(int hMidiOut);

        [DllImport("winmm.dll", CharSet = CharSet.Auto)]
        private static extern int midiOutGetNumDevs();

        /// <summary>使用するMIDI音源のチャネルを設定します。0～15</summary>
        public int Channel
        {
            get
            {
                return this.ChannelValue;
            }
            set
            {
                // No range check. The value is appended as the hex channel digit after each status
                // nibble, so channel 1 turns note-on into 0x91.
                this.ChannelValue = value;
            }
        }

        /// <summary>
        /// テンポ60～240を設定します。
        /// </summary>
        public int Tempo
        {
            get
            {
                return TempoValue;
            }
            set
            {
                // Values outside 60–240 are silently ignored. Speed is recomputed so later lengths
                // follow, e.g. 120 gives round(60000 / 120) = 500 ms per quarter note.
                if (value >= 60 & value <= 240)
                {
                    TempoValue = value;
                    Speed = (int)System.Math.Round(60000.0 / TempoValue);
                }
            }
        }

        /// <summary>
        /// 基準のオクターブ0～10を設定します。
        /// </summary>
        public int Octave
        {
            get
            {
                return OctaveValue;
            }
            set
            {
                // Like the other setters below, an out-of-range value is ignored and the previous
                // one kept.
                if (value >= 0 & value <= 10)
                    OctaveValue = value;
            }
        }

        /// <summary>
        /// 音量を0～127で設定します。
        /// </summary>
        public int Volume
        {
            get
            {
                return VolumeValue;
            }
            set
            {
                if (value >= 0 & value <= 127)
                    VolumeValue = value;
            }
        }

        /// <summary>
        /// ゲート・ステップの比率を1～8で設定します。
        /// </summary>
        public int GateStep
        {
            get
            {
                return GateStepValue;
            }
            set
            {
                // Eighths of each note's slot during which it sounds: 8 holds for the whole
                // length, 1 for an eighth of it.
                if (value >= 1 & value <= 8)
                    GateStepValue = value;
            }
        }

        /// <summary>
        /// 音色をToneConst(ENUM)で指定します。
        /// </summary>
        public ToneConst Tone
        {
            get
            {
                return ToneValue;
            }
            set
            {
                if (value >= ToneConst.AcousticGrandPiano & value <= ToneConst.Gunshot)
                    ToneValue = value;
            }
        }

        /// <summary>
        /// 音価を1～128で設定します。
        /// </summary>
        public int Duration
        {
            get
            {
                return DurationValue;
            }
            set
            {
                // Read once at the start of ExecMML as the default note length, 4 meaning a
                // quarter note; L commands in the string override it for that run.
                if (value >= 1 & value <= 128)
                    DurationValue = value;
            }
        }

        /// <summary>
        /// Defaults: octave 5, so C is MIDI key 60; volume 112; gate 7/8; quarter-note length; and
        /// 1000 ms per quarter as at tempo 60. The worker is created only after both device checks
        /// pass, and either failure throws MML_Exception.
        /// </summary>
        public MML()
        {
            Cmd = "";
            Num = 255;
            PlayFlag = false;
            Speed = 1000;
            LengG = 1000;
            LengI = 1000;
            ScaleChar = new string[] { "C", "C+", "D", "D+", "E", "F", "F+", "G", "G+", "A", "A+", "B" };

            ChannelValue = 0;
            OctaveValue = 5;
            VolumeValue = 112;
            GateStepValue = 7;
            ToneValue = ToneConst.AcousticGrandPiano;
            DurationValue = 4;
            // MIDIデバイス数を取得
            if (MML.midiOutGetNumDevs() == 0)
                throw new MML_Exception("御使用の環境では、MIDI音源を使用出来ません！");
            // MIDIデバイスを開く
            if (MML.midiOutOpen(ref HDL, -1, 0, 0, 0) != 0)
                throw new MML_Exception("御使用の環境では、MIDI音源を使用出来ません！");

            // Assigning through the property hooks DoWork to backgroundWorker_DoWork. Cancellation
            // support is required because Cancel calls CancelAsync.
            bgwPlay = new BackgroundWorker();
            bgwPlay.WorkerReportsProgress = true;
            bgwPlay.WorkerSupportsCancellation = true;

        }

        /// <summary>
        /// MML文字列の演奏を開始します（非同期）。
        /// </summary>
        /// <param name="MML">MML文字列</param>
        public void Play(string MML)
        {
            // A null string fails here with NullReferenceException, not MML_Exception.
            if (MML.Length == 0)
                throw new MML_Exception("MML文字列が指定されて居ません！");
            // 演奏の前に全体を検査し、間違いはMML_Exceptionで知らせる
            Squid.MML Check = NewPart(Channel);
            Check.CheckOnly = true;
            Check.ExecMML(MML);

            // Playback then uses the player's own worker, so the previous Play(string) must have
            // finished, or RunWorkerAsync throws InvalidOperationException. Commands such as O or
            // T leave the player's settings changed afterwards.
            bgwPlay.RunWorkerAsync(MML);
        }

        /// <summary>
        /// MML文字列の演奏を停止します（非同期）。
        /// </summary>
        public void Cancel()
        {
            bgwPlay.CancelAsync();
            PlayFlag = false;
        }

        /// <summary>
        /// MML文字列を検査してから、Channelで演奏を開始します（非同期）。
        /// </summary>
        /// <param name="MML">MML文字列</param>
        /// <param name="ErrChar">不当な時のエラー番号（1～10）</param>
        /// <returns>演奏を開始した時True</returns>
        public bool Play(string MML, ref int ErrChar)
        {
            // ErrChar codes: 1 for an empty string; 2 when the channel already has a busy part; 3
            // for any non-MML exception, including a null string; 4–9 for the ErrText message at
            // index code − 4; 10 for any other MML_Exception, such as an unknown character.
            try
            {
                if (MML.Length == 0)
                {
                    ErrChar = 1;
                    return false;
                }
                lock (Parts)
                {
                    // Only parts on the same channel count; a part whose worker has finished no
                    // longer blocks. The player's own worker from Play(string) isn't in Parts and
                    // isn't checked.
                    if (Parts.Exists(Part => Part.Channel == Channel && Part.bgwPlay.IsBusy))
                    {
                        ErrChar = 2;
                        return false;
                    }
                }
                // Checked in a clone first, so a bad string returns a code without any part
                // starting.
                Squid.MML Check = NewPart(Channel);
                Check.CheckOnly = true;
                Check.ExecMML(MML);
                StartPart(Channel, MML);
                return true;
            }
            catch (MML_Exception ex)
            {
                // Maps the message back to its code. For example, T300 throws the tempo message at
                // index 0, giving 4, while X throws "X(88)", which is not in ErrText, giving 10.
                int No = Array.IndexOf(ErrText, ex.Message);
                ErrChar = No < 0 ? 10 : No + 4;
                return false;
            }
            catch (Exception)
            {
                ErrChar = 3;
                return false;
            }
        }

        /// <summary>
        /// MML文字列の配列を、要素番号のチャネルで同時に演奏します（非同期）。
        /// </summary>
        public void Play(string[] MMLs)
        {
            // The array index becomes the channel: element 0 plays on channel 0, element 1 on
            // channel 1, and so on.
            MmlSet[] Sets = new MmlSet[MMLs.Length];
            for (int i = 0; i < MMLs.Length; i++)
            {
                Sets[i].Channel = i;
                Sets[i].MML = MMLs[i];
            }
            Play(Sets);
        }

        /// <summary>
        /// MmlSetの配列を、それぞれのチャネルで同時に演奏します（非同期）。
        /// </summary>
        public void Play(MmlSet[] MMLs)
        {
            // No pre-check or busy test here. A syntax error is thrown on that part's worker
            // thread when reached and ends only that part, and several sets may share one channel.
            // Null or empty strings are skipped.
            foreach (MmlSet Set in MMLs)
            {
                if (!string.IsNullOrEmpty(Set.MML))
                    StartPart(Set.Channel, Set.MML);
            }
        }

        /// <summary>
        /// 全ての演奏を停止します。
        /// </summary>
        /// <returns>例外が発生した時False</returns>
        public bool StopAll()
        {
            try
            {
                // Stops the player's own worker first, then every listed part. Any exception along
                // the way makes the method return false.
                Cancel();
                lock (Parts)
                    Parts.ForEach(Part => Part.Cancel());
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// 全ての演奏を停止し、MIDIデバイスを閉じます。
        /// </summary>
        public void Dispose()
        {
            // StopAll only requests stops; it doesn't wait for the workers to leave ExecMML before
            // the handle is closed.
            StopAll();
            midiOutClose(HDL);
        }

        /// <summary>
        /// Channelでテスト用の音階を演奏します（非同期）。
        /// </summary>
        public void Test()
        {
            // At T120 with L8 each note lasts round(500 * 0.5) = 250 ms: C to B in the current
            // octave, then C one octave up. The > changes only the clone's Octave.
            StartPart(Channel, "T120L8CDEFGAB>C");
        }

        // プレーヤーの設定を引き継ぎ、自分の状態とBackgroundWorkerを持つパートを作る
        private Squid.MML NewPart(int Channel)
        {
            // MemberwiseClone copies every field, including HDL, Parts and settings, and also the
            // reference to the player's worker, which the next lines replace.
            Squid.MML Part = (Squid.MML)MemberwiseClone();
            Part.ChannelValue = Channel;
            // Assigning a new worker through the property wires it to this clone's handler.
            // Without it, the clone would share the player's worker and its IsBusy state.
            Part.bgwPlay = new BackgroundWorker();
            Part.bgwPlay.WorkerSupportsCancellation = true;
            return Part;
        }

        private void StartPart(int Channel, string MML)
        {
            Squid.MML Part = NewPart(Channel);
            lock (Parts)
            {
                // Drops parts whose worker is no longer busy, so the list doesn't grow with every
                // played string.
                Parts.RemoveAll(Done => !Done.bgwPlay.IsBusy);
                Parts.Add(Part);
            }
            // Runs ExecMML on the clone's worker thread without a check pass, so strings from
            // Play(MmlSet[]) and Test play unchecked.
            Part.bgwPlay.RunWorkerAsync(MML);
        }

        private void backgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            // Runs on a thread-pool thread. An exception from ExecMML ends the worker, and
            // BackgroundWorker hands it to RunWorkerCompleted rather than to the caller of Play.
            ExecMML((string)e.Argument);
        }

        /// <summary>
        /// Reads the string left to right with j as the cursor. Each branch consumes its command
        /// and arguments, then either updates the running state or sounds or waits. Any unconsumed
        /// or unknown character reaches the last else and throws. Settings carry over to later
        /// commands of the same call.
        /// </summary>
        void ExecMML(string MML)
        {
            int Char = 0;
            // Only CRLF, LF and spaces are stripped; a tab or lone CR reaches the final else and
            // throws. Uppercasing lets lowercase commands and chord names match.
            MML = MML.Replace("\r\n", "").Replace("\n", "").Replace(" ", "").ToUpper(); // Enter、改行、スペースの削除

            float Addstep;
            bool HasArg;
            int Tmpnum;
            int j = 0;
            // If Cancel ran before the worker got here, its PlayFlag = false would be overwritten,
            // so the pending cancellation is read instead.
            PlayFlag = !bgwPlay.CancellationPending;    // 開始前に停止された時は演奏しない
            // Duration 4 gives LengStep 1 and LengG = Speed; Duration 8 gives 0.5.
            LengStep = 4.0f / Duration;
            LengG = (int)System.Math.Round(Speed * LengStep);
            // Program change. Tone 25 on channel 1 builds 19C1, parsed as 0x19C1: status 0xC1,
            // data byte 25. Leading zeros in the enum's hex text don't change the parsed number.
            Send(Tone.ToString("X") + "C" + Channel.ToString("X"));
            while (j < MML.Length & PlayFlag)
            {
                HasArg = false;
                // Char becomes the semitone above C within the octave.
                if (MML[j] >= 'A' && MML[j] <= 'G')
                {

                    // 音符指定（音階指定）
                    switch (MML.Substring(j, 1))
                    {
                        case "A":
                            {
                                j += 1;
                                Char = 9;
                                break;
                            }
                        case "B":
                            {
                                j += 1;
                                Char = 11;
                                break;
                            }
                        case "C":
                            {
                                j += 1;
                                Char = 0;
                                break;
                            }
                        case "D":
                            {
                                j += 1;
                                Char = 2;
                                break;
                            }
                        case "E":
                            {
                                j += 1;
                                Char = 4;
                                break;
                            }
                        case "F":
                            {
                                j += 1;
                                Char = 5;
                                break;
                            }
                        case "G":
                            {
                                j += 1;
                                Char = 7;
                                break;
                            }
                    }

                    if (j < MML.Length)
                    {
                        // 半音指定
                        switch (MML.Substring(j, 1))
                        {
                            // Accidentals wrap inside the octave without changing it: B+ gives 0,
                            // the C of the same octave, and C- gives 11, the B at its top.
                            case "+":
                            case "#":
                                {
                                    j += 1;
                                    Char += 1;
                                    if (Char > 11)
                                        Char = 0;
                                    break;
                                }
                            case "-":
                                {
                                    j += 1;
                                    Char -= 1;
                                    if (Char < 0)
                                        Char = 11;
                                    break;
                                }
                        }

                        // 音価指定
                        string CStr = GetNumber(MML, j);
                        // A length outside 1–128, or too long for an int, leaves its digits
                        // unconsumed. The next loop pass then meets a digit and throws the
                        // unknown-character error.
                        if (CStr.Length > 0)
                        {
                            if (int.TryParse(CStr, out Tmpnum))
                            {
                                if (Tmpnum >= 1 & Tmpnum <= 128)
                                {
                                    j += CStr.Length;
                                    HasArg = true;
                                    Addstep = 1.0f;

                                    // Substring at the end of the string throws
                                    // ArgumentOutOfRangeException, which is swallowed so a length
                                    // may end the string. Each dot multiplies by 1.5, and at most
                                    // two dots are read.
                                    try
                                    {
                                        if (MML.Substring(j, 1) == ".")
                                        {
                                            Addstep *= 1.5f;
                                            j += 1;
                                            if (MML.Substring(j, 1) == ".")
                                            {
                                                Addstep *= 1.5f;
                                                j += 1;
                                            }
                                        }
                                    }
                                    catch (System.ArgumentOutOfRangeException)
                                    {

                                    }
                                    catch (Exception ex)
                                    {
                                        // Any other exception is rewrapped so callers only see
                                        // MML_Exception.
                                        throw new MML_Exception(ex.Message);
                                    }
                                    // Example: Speed 500 and C8. give round(500 * 0.5 * 1.5) = 375
                                    // ms.
                                    LengI = (int)System.Math.Round(Speed * (4.0f / Tmpnum) * Addstep);
                                }
                            }
                        }
                    }

                    // Octave 5 with C gives key 60. HasArg picks this note's own length; otherwise
                    // the current L length applies.
                    Sound(new int[] { Octave * 12 + Char }, HasArg ? LengI : LengG);
                }
                // Rest note
                else if (MML.Substring(j, 1) == "R" | MML.Substring(j, 1) == "P")
                {
                    // 音価指定（の前にR(P)を読み飛ばし）
                    j += 1;

                    // Rests share the note's length rules but only wait the full length; no
                    // message is sent and there is no gate split.
                    if (j < MML.Length)
                    {
                        string CStr = GetNumber(MML, j);
                        if (CStr.Length > 0)
                        {
                            if (int.TryParse(CStr, out Tmpnum))
                            {
                                if (Tmpnum >= 1 & Tmpnum <= 128)
                                {
                                    j += CStr.Length;
                                    HasArg = true;
                                    Addstep = 1.0f;

                                    try
                                    {
                                        if (MML.Substring(j, 1) == ".")
                                        {
                                            Addstep *= 1.5f;
                                            j += 1;
                                            if (MML.Substring(j, 1) == ".")
                                            {
                                                Addstep *= 1.5f;
                                                j += 1;
                                            }
                                        }
                                    }
                                    catch (System.ArgumentOutOfRangeException)
                                    {

                                    }
                                    catch (Exception ex)
                                    {
                                        throw new MML_Exception(ex.Message);
                                    }
                                    LengI = (int)System.Math.Round(Speed * (4.0f / Tmpnum) * Addstep);
                                }
                            }
                        }
                    }
                    if (HasArg)
                        Wait(LengI);
                    else
                    {
                        Wait(LengG);
                    }
                }
                // High tone
                else if (MML.Substring(j, 1) == ">")
                {
                    // The property setter ignores 11 and −1, and the explicit checks keep the same
                    // 0–10 bounds.
                    Octave += 1; if (Octave > 10) Octave = 10;
                    j += 1;
                }
                // Low tone
                else if (MML.Substring(j, 1) == "<")
                {
                    Octave -= 1; if (Octave < 0) Octave = 0;
                    j += 1;
                }
                // Tempo setting
                else if (MML.Substring(j, 1) == "T")
                {
                    j += 1;

                    string CStr = GetNumber(MML, j);
                    if (CStr.Length > 0)
                    {
                        if (int.TryParse(CStr, out Tmpnum))
                        {
                            if (Tmpnum >= 60 & Tmpnum <= 240)
                            {
                                j += CStr.Length;
                                HasArg = true;
                                // Tempo's setter already sets Speed. LengG is recomputed from
                                // LengStep so the current L length keeps its note value; L8 at
                                // T120 becomes 250 ms.
                                Tempo = Tmpnum;
                                Speed = (int)System.Math.Round(60000.0d / Tempo);
                                LengG = (int)System.Math.Round(Speed * LengStep);
                            }
                        }
                    }
                    // A missing or out-of-range argument throws the specific message that
                    // Play(string, ref int) maps to codes 4–9.
                    if (!HasArg)
                        throw new MML_Exception("テンポの指定に間違いが有ります！");
                }
                // Octave setting
                else if (MML.Substring(j, 1) == "O")
                {
                    j += 1;

                    string CStr = GetNumber(MML, j);
                    if (CStr.Length > 0)
                    {
                        if (int.TryParse(CStr, out Tmpnum))
                        {
                            if (Tmpnum >= 0 & Tmpnum <= 10)
                            {
                                j += CStr.Length;
                                HasArg = true;
                                Octave = Tmpnum;
                            }
                        }
                    }
                    if (!HasArg)
                        throw new MML_Exception("オクターブの指定に間違いが有ります！");
                }
                // Note Length setting
                else if (MML.Substring(j, 1) == "L")
                {
                    j += 1;

                    string CStr = GetNumber(MML, j);
                    if (CStr.Length > 0)
                    {
                        if (int.TryParse(CStr, out Tmpnum))
                        {
                            if (Tmpnum >= 1 & Tmpnum <= 128)
                            {
                                j += CStr.Length;
                                HasArg = true;
                                Addstep = 1.0f;
                                // Here the end of the string is checked before each dot, with the
                                // same 1.5 factor per dot as for notes.
                                if (j < MML.Length && MML.Substring(j, 1) == ".")
                                {
                                    Addstep *= 1.5f;
                                    j += 1;
                                    if (j < MML.Length && MML.Substring(j, 1) == ".")
                                    {
                                        Addstep *= 1.5f;
                                        j += 1;
                                    }
                                }
                                // Example: L4. gives LengStep 1.5, and at Speed 500 LengG becomes
                                // 750.
                                LengStep = 4.0f / Tmpnum * Addstep;
                                LengG = (int)System.Math.Round(Speed * LengStep);
                            }
                        }
                    }
                    if (!HasArg)
                        throw new MML_Exception("音長の指定に間違いが有ります！");
                }
                // GateStep setting
                else if (MML.Substring(j, 1) == "Q")
                {
                    j += 1;

                    string CStr = GetNumber(MML, j);
                    if (CStr.Length > 0)
                    {
                        if (int.TryParse(CStr, out Tmpnum))
                        {
                            if (Tmpnum >= 1 & Tmpnum <= 8)
                            {
                                j += CStr.Length;
                                HasArg = true;
                                // Takes effect from the next Sound call.
                                GateStep = Tmpnum;
                            }
                        }
                    }
                    if (!HasArg)
                        throw new MML_Exception("ゲート・ステップ比の指定に間違いが有ります！");
                }
                // Volume and Instrumental timbre setting
                else if (MML.Substring(j, 1) == "@")
                {
                    j += 1;
                    // @V sets volume 0–127 directly. @ followed by anything else is read as a
                    // program number, and @ at the end of the string yields an empty number and
                    // the tone error.
                    if (j < MML.Length && MML.Substring(j, 1) == "V")
                    {
                        j += 1;
                        // Volume setting
                        string CStr = GetNumber(MML, j);
                        if (CStr.Length > 0)
                        {
                            if (int.TryParse(CStr, out Tmpnum))
                            {
                                if (Tmpnum >= 0 & Tmpnum <= 127)
                                {
                                    j += CStr.Length;
                                    HasArg = true;
                                    Volume = Tmpnum;
                                }
                            }
                        }
                        if (!HasArg)
                            throw new MML_Exception("音量の指定に間違いが有ります！");
                    }
                    else
                    {
                        // Instrumental timbre setting
                        string CStr = GetNumber(MML, j);
                        if (CStr.Length > 0)
                        {
                            if (int.TryParse(CStr, out Tmpnum))
                            {
                                if (Tmpnum >= 0 & Tmpnum <= 127)
                                {
                                    j += CStr.Length;
                                    HasArg = true;
                                    Tone = (ToneConst)Tmpnum;
                                }
                            }
                        }
                        if (!HasArg)
                            throw new MML_Exception("音色の指定に間違いが有ります！");
                        // Sent at once so the following notes use the new instrument; PadLeft only
                        // adds a leading zero, leaving the parsed value unchanged.
                        Send(Tone.ToString("X").PadLeft(2, '0') + "C" + Channel.ToString("X"));
                    }
                }
                // Volume setting
                else if (MML.Substring(j, 1) == "V")
                {
                    j += 1;

                    string CStr = GetNumber(MML, j);
                    if (CStr.Length > 0)
                    {
                        if (int.TryParse(CStr, out Tmpnum))
                        {
                            if (Tmpnum >= 0 & Tmpnum <= 15)
                            {
                                j += CStr.Length;
                                HasArg = true;
                                // V uses a 0–15 scale multiplied by 8: V15 gives 120, V8 gives 64.
                                Volume = Tmpnum * 8;
                            }
                        }
                    }
                    if (!HasArg)
                        throw new MML_Exception("音量の指定に間違いが有ります！");
                }
                // Chord
                else if (MML.Substring(j, 1) == "[")
                {
                    // The text between [ and ] is compared with each uppercased ChordName, so [dm]
                    // and [Dm] both find Dm. A missing ] or an unknown name throws the
                    // unknown-character error for [.
                    int Last = MML.IndexOf("]", j);
                    int No = Last < 0 ? -1 : Array.FindIndex(ChordName, Name => Name.ToUpper() == MML.Substring(j + 1, Last - j - 1));
                    if (No < 0)
                        throw new MML_Exception(MML.Substring(j, 1) + "(" + Strings.Asc(MML.Substring(j, 1)) + ")");
                    j = Last + 1;
                    // All chord notes start and stop together at the current default length LengG;
                    // no per-chord length is read. Example: [G7] at octave 5 sends keys 67, 71, 74
                    // and 77.
                    Sound(Array.ConvertAll(ChordNote[No], Note => Octave * 12 + Note), LengG);
                }
                // NOT USED
                else if (MML.Substring(j, 1) == "{")
                    j += 1;
                else
                    throw new MML_Exception(MML.Substring(j, 1) + "(" + Strings.Asc(MML.Substring(j, 1)) + ")");
            }
            // Marks playback finished when the end of the string is reached.
            PlayFlag = false;
        }

        // 音符（和音）を鳴らし、ゲート・ステップ比で止める
        private void Sound(int[] Notes, int Leng)
        {
            // Note-on for each key: volume 112 and key 60 on channel 0 give 703C90, which is
            // status 0x90, key 0x3C, velocity 0x70.
            foreach (int Note in Notes)
                Send(Volume.ToString("X") + Note.ToString("X").PadLeft(2, '0') + "9" + Channel.ToString("X"));
            // Gate split: with Leng 500 and GateStep 7 the notes sound for round(437.5) = 438 ms.
            // After note-off, the rest of the slot, round(62.5) = 62 ms, is silent. Math.Round
            // rounds halves to even, and here the two parts still add up to 500.
            Wait((int)System.Math.Round(Leng * (GateStep / 8.0d)));
            foreach (int Note in Notes)
                Send(Volume.ToString("X") + Note.ToString("X").PadLeft(2, '0') + "8" + Channel.ToString("X"));
            Wait((int)System.Math.Round(Leng * ((8 - GateStep) / 8.0d)));
        }

        // 検査のみの時は、送信も待機もしない
        private void Send(string Command)
        {
            // Converts the hex text into the packed int that midiOutShortMsg expects; the return
            // code is not read.
            if (!CheckOnly)
                midiOutShortMsg(HDL, System.Convert.ToInt32(Command, 16));
        }

        private void Wait(int Leng)
        {
            // Blocking the worker thread is what paces playback; in check mode the whole string
            // runs without delay.
            if (!CheckOnly)
                Thread.Sleep(Leng);
        }

        /// <summary>
        /// Returns the run of digits starting at Ptr, or an empty string when Ptr is at the end or
        /// its character isn't a digit. Signs and dots are never included; GetNumber("T120L8", 1)
        /// gives 120.
        /// </summary>
        private string GetNumber(string MML, int Ptr)
        {
            bool _EXIT = false;
            int i = 0;
            string CChar;
            string CStr = "";

            while (!_EXIT && Ptr + i < MML.Length)
            {
                CChar = MML.Substring(Ptr + i, 1);
                switch (CChar)
                {
                    case "0":
                    case "1":
                    case "2":
                    case "3":
                    case "4":
                    case "5":
                    case "6":
                    case "7":
                    case "8":
                    case "9":
                        {
                            CStr += CChar;
                            i += 1;
                            break;
                        }
                    default:
                        {
                            _EXIT = true;
                            break;
                        }
                }
                if (Ptr + i >= MML.Length)
                    _EXIT = true;
            }
            return CStr;

        }

    }
}
