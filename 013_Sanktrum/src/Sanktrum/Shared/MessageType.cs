/*
 * Fixed integer codes for message kinds; renumbering one changes what the same number means.
 */
namespace Sanktrum.Shared
{
	public enum MessageType:int { 
									MSG_NONE=0,                  
									MSG_MESSAGE=1,               
									MSG_COMBAT_ATTACK=2,         
									MSG_COMBAT_ENEMY_ATTACK =3,  
									MSG_NOTICE=4,
                                    MSG_FROM_CHAT_MESSAGE=5,
    								}

    
}
