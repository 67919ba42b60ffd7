namespace MelvoVio.ShopEdge.AmazonWSProvider.OM
{
    /// <Summary>
    ///     this class holds the response received from either an item search or
    ///     item lookup request
    /// </Summary>
    public class ItemResponse
    {

        /// <summary>
        /// Holds the Items blocks and the echoed request from a search, a lookup, or a list
        /// converted to the same shape.
        /// </summary>
        private Items[]			items;
        private OperationRequest operationRequest;

        public Items[] Items {
            set	{ items				= value;	}
            get	{ return items;					}
        }//Items

        public OperationRequest OperationRequest {
            set	{ operationRequest	= value;	}
            get	{ return operationRequest;		}
        }//OperationRequest
    }//class
}//namespace
