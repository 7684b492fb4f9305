using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace Buttons
{
	/// <summary>
	/// Plays the game's sound effects from in-memory wave data through the native PlaySound call,
	/// and only while SoundEnabled is true.
	/// </summary>
	public static class GameSoundPlayer
	{
		/// <summary>
		/// Each member's position must match the entry at the same index in soundNames, since Play
		/// looks the name up by casting the enum to int.
		/// </summary>
		public enum Sounds
		{
			Swap,
			ShapeHit,
			WeaponBonus,
			TimeBonus,
			LevelSubmitted
		}

		#region Constants and enums.
		/// <summary>
		/// Flags for playing sounds. Hex values taken from winbase.h
		/// </summary>
		private enum Flags
		{
			/// <summary>
			/// play synchronously (default)
			/// </summary>
			SND_SYNC = 0x0,
			/// <summary>
			/// play asynchronously
			/// </summary>
			SND_ASYNC = 0x1,
			/// <summary>
			/// silence not default, if sound not found
			/// </summary>
			SND_NODEFAULT = 0x2,
			/// <summary>
			/// pszSound points to a memory file
			/// </summary>
			SND_MEMORY = 0x4,
			/// <summary>
			/// loop the sound until next sndPlaySound
			/// </summary>
			SND_LOOP = 0x8,
			/// <summary>
			/// don't stop any currently playing sound
			/// </summary>
			SND_NOSTOP = 0x10,
			/// <summary>
			/// don't wait if the driver is busy
			/// </summary>
			SND_NOWAIT = 0x2000,
			/// <summary>
			/// name is a registry alias
			/// </summary>
			SND_ALIAS = 0x10000,   
			/// <summary>
			/// alias is a predefined ID
			/// </summary>
			SND_ALIAS_ID = 0x110000,
			/// <summary>
			/// name is file name
			/// </summary>
			SND_FILENAME = 0x20000,
			/// <summary>
			/// name is resource name or atom
			/// </summary>
			SND_RESOURCE = 0x40004
		}
		#endregion

		#region P/Invoke
		[DllImport("CoreDll.DLL", EntryPoint = "PlaySound", SetLastError = true)]
		private static extern int WCE_PlaySound(string szSound, IntPtr hMod, int flags);

		/// <summary>
		/// Same native entry point, marshalled with a byte array so SND_MEMORY can pass the sound
		/// data itself instead of a name.
		/// </summary>
		[DllImport("CoreDll.DLL", EntryPoint = "PlaySound", SetLastError = true)]
		private static extern int WCE_PlaySoundBytes(byte[] szSound, IntPtr hMod, int flags);
		#endregion

		/// <summary>
		/// Order must follow the Sounds enum; adding a sound means adding it here, to the enum and
		/// to the static constructor.
		/// </summary>
		private static string[] soundNames = { "Swap", "ShapeHit", "WeaponBonus", "TimeBonus", "LevelSubmitted" };
		private static Dictionary<string, byte[]> m_soundStreams = new Dictionary<string, byte[]>();
		/// <summary>
		/// Starts off, so nothing plays until a caller turns sound on.
		/// </summary>
		private static bool sound_enabled = false;

		/// <summary>
		/// Loads every sound's bytes once, when the class is first used.
		/// </summary>
		static GameSoundPlayer()
		{
			m_soundStreams["Swap"] = resSounds.Swap;
			m_soundStreams["ShapeHit"] = resSounds.ShapeHit;
			m_soundStreams["WeaponBonus"] = resSounds.WeaponBonus;
            m_soundStreams["TimeBonus"] = resSounds.TimeBonus;
            m_soundStreams["LevelSubmitted"] = resSounds.LevelSubmitted;
		}

		/// <summary>
		/// Returns at once; with SND_ASYNC a newer sound replaces one that is still playing.
		/// </summary>
		public static void Play(Sounds sound)
		{
			if (sound_enabled)
			{
				if (m_soundStreams.ContainsKey(soundNames[(int)sound]))
				{
					WCE_PlaySoundBytes(m_soundStreams[soundNames[(int)sound]], IntPtr.Zero, (int)(Flags.SND_ASYNC | Flags.SND_MEMORY));
				}
			}
		}

		/// <summary>
		/// Loops until the next PlaySound call, such as Stop or another Play.
		/// </summary>
		public static void PlayLooping(Sounds sound)
		{
			if (sound_enabled)
			{
				if (m_soundStreams.ContainsKey(soundNames[(int)sound]))
				{
					WCE_PlaySoundBytes(m_soundStreams[soundNames[(int)sound]], IntPtr.Zero, (int)(Flags.SND_ASYNC | Flags.SND_MEMORY | Flags.SND_LOOP));
				}
			}
		}

		/// <summary>
		/// Silences whatever is playing; the argument is not used, so any sound stops, and this
		/// runs even when sound is disabled.
		/// </summary>
		public static void Stop(Sounds sound)
		{
			WCE_PlaySoundBytes(null, IntPtr.Zero, (int)(Flags.SND_ASYNC));
		}

		public static bool SoundEnabled
		{
			get
			{
				return sound_enabled;
			}

			set
			{
				sound_enabled = value;
			}
		}
	}
}
