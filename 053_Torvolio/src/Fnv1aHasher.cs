/*
 * Hashes a string with 32-bit FNV-1a over its UTF-16 chars; null gives 0, and an empty string
 * gives the offset basis.
 */
using System.Runtime.CompilerServices;

internal sealed class Fnv1aHasher
	{
		internal static uint ComputeHash ( string text )
			{
				uint uIntFNV;
				if ( text != null )
					{
						uIntFNV = 2166136261u;
						for ( int i = 0; i < text.Length; i++ )
							{
								char c = text[ i ];
								// XOR comes before the multiply by the FNV prime, and the product
								// wraps modulo 2^32.
								uIntFNV = ( ( uint ) c ^ uIntFNV ) * 16777619u;
							}
					}
				else
					{
						uIntFNV = 0u;
					}
				return uIntFNV;
			}
	}
