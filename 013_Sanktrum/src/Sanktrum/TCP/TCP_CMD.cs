/*
 * Gives names to the integer command codes of the TCP protocol, in numeric bands: client commands
 * from 499 to 565, server messages from 1000 to 1075, root console commands from 2000 to 2019, and
 * two internal codes at 5000 and 7000. Every member has an explicit value, so the order of
 * declaration and the regions play no part in the numbers. The enum is int-backed, so casting any
 * int to TCP_CMD succeeds even when no member carries that value; Enum.IsDefined tests whether a
 * raw code has a name.
 */
using System;

namespace Sanktrum.TCP
{
	/// <summary>
	/// All TCP/IP command codes
	/// </summary>
	public enum TCP_CMD
	{

	#region Client

		// Client connection
		CMD_NOOP				= 0,
		/// <summary>
		/// CMD_NOOP above is 0, which is also default(TCP_CMD), so an enum field never assigned
		/// reads as CMD_NOOP. The client band then starts at 499 and runs without gaps up to
		/// CMD_REBEL_POWER_UP at 565.
		/// </summary>
		CMD_CONNECT				= 499,     
		CMD_ACK					= 500,       
		CMD_LOGIN				= 501,  
		CMD_OFFLINE				= 502, 
		CMD_MESSAGE				= 503, 
		CMD_PING				= 504,       
		CMD_REGISTER_USER		= 505, 
		CMD_AUTHORIZE			= 506,
		CMD_DISCONNECT			= 507,
		CMD_LOGOFF				= 508,

		// General Commands
		CMD_MAP					= 509,
		CMD_ARMY_SYNC			= 510,
		CMD_MOVE_UNIT			= 511,
		CMD_CASTLE				= 512,
		CMD_CHANGE_CASTLE_NAME	= 513,
		CMD_CHANGE_OWNER_NAME	= 514,

		CMD_PLAYER_REQUEST		= 515,
		CMD_CHAT_JOIN_PUBLIC    = 516,
		CMD_CHAT_QUIT_PUBLIC    = 517,
		CMD_CHAT_MESSAGE        = 518,

		CMD_CHANGE_PLAYER_FLAG  = 519,

		CMD_BUILD_REQUEST       = 520,
		CMD_BUILD_UNIT          = 521,
		CMD_CANCEL_UNIT         = 522,
		CMD_CASTLE_UPGRADE      = 523,

		CMD_MISSILE_ATTACK      = 524,
		
		CMD_PRIVATE_REQUEST     = 525,
		CMD_PRIVATE_MESSAGE     = 526,

		CMD_BANNER              = 527,
		
		CMD_GET_OFFLINE_MESSAGES= 528,

		CMD_VIEW_BLOCK          = 529,

		CMD_SABOTAGE			= 530,
		CMD_LAY_MINE			= 531,
		CMD_DETONATE			= 532,

		CMD_PERSONAL_INFO		= 533,

		CMD_UNIT_TICKS			= 534,
		CMD_UNIT_SENTRY			= 535,

		CMD_SET_USER_PASSWORD	= 536,

		CMD_SET_VOTE			= 537,

		CMD_VACATION			= 538,
		
		CMD_PERSONAL_INFO2		= 539,

		CMD_VOTE				= 540,

		CMD_TICK_REQUEST		= 541,

		CMD_NEAREST_TICK_REQUEST= 542,

		CMD_CC_HEADER			= 543,

		CMD_MOVE_GROUP			= 544,
		
		CMD_TICK_T				= 545,
		CMD_MESSAGE_PROCESSED	= 546,

		CMD_TEST_COMBAT_MODE	= 547,

		CMD_CHECK_PLAYER		= 548,

		CMD_KILL_OFFLINE		= 549,
		CMD_GET_COST			= 550,
		CMD_GIVE_UP				= 551,
		CMD_SCORES_TO_MONEY		= 552,
		CMD_MONEY_TRANSFER		= 553,
		CMD_SNK_TO_GOLD			= 554,
		CMD_POWERUP_UNIT		= 555,

		CMD_GET_TREASURES		= 556,
		CMD_GET_PROFIT			= 557,
		CMD_TRANSFER_UNIT		= 558,
		CMD_DIPLOMACY			= 559,


		CMD_ART_REQUEST			= 560,
		CMD_ART_PICKUP_DROP		= 561,
		CMD_ART_USE				= 562,
		CMD_ART_BURN			= 563,
		
		/// <summary>
		/// CMD_VERSION is 564 and VERSION_INFO at the end of the enum is 103, so these two are
		/// distinct values and never compare equal.
		/// </summary>
		CMD_VERSION				= 564,

		CMD_REBEL_POWER_UP      = 565,

	#endregion

	// Server
		// Root console commands
		CMD_ROOT_STOP_SERVER	= 2000,
		/// <summary>
		/// Root console codes fill the 2000 band from CMD_ROOT_STOP_SERVER onward. No member takes
		/// 2015, so CMD_ROOT_CREATE_CASTLE_DATA at 2016 sits two steps after
		/// CMD_ROOT_GET_VOTING_RESULT at 2014.
		/// </summary>
		CMD_ROOT_PLAYERS_ONLINE	= 2001,
		CMD_ROOT_KILL_PLAYER	= 2002,
		CMD_ROOT_MASS_KILL		= 2003,
		CMD_ROOT_CREATE_MAP		= 2004,
		CMD_ROOT_CREATE_GAME	= 2005,
		CMD_ROOT_ADD_BANNER		= 2006,
		CMD_ROOT_BROADCAST_MESSAGE = 2007,
		
		CMD_ROOT_CREATE_MAP_DATA  = 2008,
		CMD_ROOT_CREATE_MAP_END   = 2009,
		CMD_ROOT_CREATE_GAME_END  = 2010,

		CMD_ROOT_WIDE_BROADCAST_MESSAGE = 2011,

		CMD_ROOT_NEW_VOTING     = 2012,

		CMD_ROOT_CLOSE_CURRENT_VOTING = 2013,

		CMD_ROOT_GET_VOTING_RESULT = 2014,

		CMD_ROOT_CREATE_CASTLE_DATA = 2016,

		CMD_ROOT_CREATE_CASTLE_END  = 2017,

		CMD_ROOT_CREATE_ACCESS_LIST = 2018,
		CMD_ROOT_CREATE_TEAMS		= 2019,

		// Server commands
		SVR_ACK					= 1000,
		/// <summary>
		/// Server codes are declared after the root block yet hold lower numbers, starting at
		/// SVR_ACK (1000); this works because each value is written out. No member in this band
		/// takes 1042.
		/// </summary>
		SVR_DEBUG_MESSAGE		= 1001,
		SVR_BROADCAST_MESSAGE	= 1002,
		SVR_PERSONAL_MESSAGE	= 1003,
		SVR_CHANNEL_MESSAGE		= 1004,
		SVR_PONG				= 1005,
		SVR_KILL				= 1006,

		SVR_LOGIN_YES_NEW		= 1007,
		SVR_LOGIN_FAILED		= 1008,

		SVR_REGISTRATION_SUCCESSFULL = 1009,
		SVR_REGISTRATION_FAILED		 = 1010,

		SVR_AUTHORIZE_FAILED		 = 1011,
		SVR_AUTHORIZE_SUCCESSFULL	 = 1012,

		SVR_GAME_DESC			= 1013,
		SVR_GAMES_DESC_END		= 1014,

		SVR_LOGIN_YES_JOIN		= 1015,
		SVR_LOGIN_NO_UNIQUE_UIN	= 1016,
		SVR_LOGIN_NO_PLACES_LEFT= 1017,

		SVR_MAP					= 1018,
		SVR_CASTLE				= 1019,

		SVR_UNIT_SYNC			= 1020,

		SVR_REDRAW				= 1021,

		SVR_MOVE_UNIT			= 1022,

		SVR_CASTLE_INFO			= 1023,

		SVR_ARMY_SYNC			= 1024,

		SVR_SET_PLAYER_NAME		= 1025,

		SVR_BANNER_START		= 1026,
		SVR_BANNER				= 1027,
		SVR_BANNER_END			= 1028,

		SVR_PLAYER_REQUEST	    = 1029,
		SVR_PLAYER_REQUEST2     = 1030,
		SVR_NO_PLAYER			= 1031,

		SVR_END_OFFLINE			= 1032,

		SVR_GET_COST			= 1033,

		SVR_NO_MONEY_LEFT		= 1034,

		SVR_BUILD_REQUEST_START = 1035,
		SVR_BUILD_REQUEST		= 1036,
		SVR_BUILD_REQUEST_END	= 1037,

		SVR_ACTION_MESSAGE		= 1038,

		SVR_COMBAT_RESULT		= 1039,

		SVR_LOADED				= 1040,

		SVR_CHANGE_OWNER_NAME   = 1041,

		SVR_PRIVATE_REQUEST     = 1043,
		SVR_PRIVATE_MESSAGE     = 1044,

		SVR_GOLD_SYNC           = 1045,

		SVR_ASTERIK_MESSAGE		= 1046,

		SVR_BANNER_INFO			= 1047,

		SVR_OFFLINE_MESSAGES_END_SYNC = 1048,

		SVR_UNIT_SYNC_OWN       = 1049,
		SVR_UNIT_SYNC_HIDE      = 1050,
		SVR_UNIT_SYNC_ENEMY     = 1051,
		SVR_SABOTAGE			= 1052,
		SVR_LAY_MINE			= 1053,
		SVR_DETONATE			= 1054,

		SVR_PERSONAL_INFO		= 1055,

		SVR_POINTED_NOTICE		= 1056,

		SVR_UNIT_TICKS			= 1057,

		SVR_SET_VOTE			= 1058,

		SVR_VACATION			= 1059,

		SVR_LOGIN_NO_UNIQUE_LOGIN = 1060,

		SVR_VOTING				= 1061,

		
		SVR_TICK_REQUEST		= 1062,

		SVR_NEAREST_TICK_REQUEST = 1063,


		SVR_NAVIGATE			= 1064,
		SVR_TICK				= 1065,
		SVR_TICK_T				= 1066,
		SVR_MESSAGE_PROCESSED	= 1067,

		SVR_UNIT_SYNC_ENEMY_EX  = 1068,


		
		SVR_TREASURES			= 1067,
		SVR_GOLD_NOT_ENOUGH		= 1068,
		SVR_DIPLOMACY			= 1069,
		SVR_ARTS_DESC			= 1070,
		SVR_ART_INFO			= 1071,
		SVR_MDFS_SYNC			= 1072,
		SVR_ARTF_SYNC			= 1073,
		SVR_PLAYERS_SYNC		= 1074,
		SVR_TICK_START			= 1075,


		// Server internal messages
		SVR_NOTICE				= 5000,
		/// <summary>
		/// SVR_NOTICE at 5000 and NETWORK_ERROR at 7000 lie outside the client, server and root
		/// bands, as does VERSION_INFO at 103, so a test of a code against any of those bands
		/// leaves them out.
		/// </summary>
		NETWORK_ERROR			= 7000,

		
		// Version Info
		VERSION_INFO			= 103

	}
}
